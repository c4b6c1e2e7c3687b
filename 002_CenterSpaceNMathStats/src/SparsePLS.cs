/*
 * Fits a partial least squares model and predicts from it, with optional per-component limits on
 * how many X and Y columns each weight vector may keep. Calculate checks the arguments, fills in
 * default keep counts and standardizes clones of X and Y, rejecting constant columns. It then runs
 * IterateCalc, which for each component seeds weights from the first singular vectors of X^T Y,
 * alternates between X and Y weights and scores until the X weights settle, and then deflates X
 * and Y. When FindMissingIndices reports index pairs, those entries are zeroed and ScaledProduct
 * replaces plain dot-product scaling. The Coefficients getter builds a regression matrix on first
 * use, and both Predict overloads map input in with the X means and scales and results out with
 * the Y ones.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CenterSpace.NMath.Core;
using CenterSpace.NMath.Matrix;
using App.Numerics;

namespace CenterSpace.NMath.Stats
{
   public class SparsePls : IPLS2Calc
   {
      /// <summary>
      /// Set to true at the start of each fit and cleared when any component's inner loop reaches
      /// the iteration limit; IsGood reports it.
      /// </summary>
      private bool goodModelParams_;
      private string message_;
      private DoubleVector xCenters_;
      private DoubleVector xScales_;
      private DoubleVector yCenters_;
      private DoubleVector yScales_;
      private DoubleMatrix centeredScaledX_;
      private DoubleMatrix centeredScaledY_;
      /// <summary>
      /// Per component, the number of X columns the weight vector may keep; component k passes
      /// xVar_ minus keepX_[k] to SoftThreshold. When left null, it is filled with X.Cols for every
      /// component.
      /// </summary>
      private int[] keepX_;
      private int[] keepY_;
      private DoubleMatrix coefficients_;
      /// <summary>
      /// Column k holds the X regression vector X^T t / (t·t) from component k, which the
      /// Coefficients getter pairs with pLoadings_.
      /// </summary>
      private DoubleMatrix cMatrix_;
      /// <summary>
      /// Only its diagonal is written: entry k is t·u / t·t for component k, so every off-diagonal
      /// entry stays zero.
      /// </summary>
      private DoubleMatrix uLoadings_;
      private DoubleMatrix pLoadings_;
      private DoubleMatrix qLoadings_;
      /// <summary>
      /// Column k is filled only in Regression mode, and fMatrix_ only in Canonical mode; the other
      /// matrix keeps its zero columns.
      /// </summary>
      private DoubleMatrix eMatrix_;
      private DoubleMatrix fMatrix_;
      private DoubleMatrix tVariates_;
      private DoubleMatrix uVariates_;
      /// <summary>
      /// Latent vectors of the component being extracted; IterateCalc copies them into column k of
      /// tVariates_ and uVariates_.
      /// </summary>
      private DoubleVector variatesT_;
      private DoubleVector variatesU_;
      private double tolerance_;
      private int maxIterations_;
      private int nObs_;
      private int xVar_;
      private int yVar_;
      private bool hasXIndices_;
      /// <summary>
      /// Index pairs (I = row, J = column) from FindMissingIndices; when hasXIndices_ is set, these
      /// entries are zeroed in the working copy and left out of the divisors in ScaledProduct.
      /// </summary>
      private IntPair[] xIndices_;
      private bool hasYIndices_;
      private IntPair[] yIndices_;

      public SparsePls(SparsePLSMode mode = SparsePLSMode.Regression, int[] keepX = null, int[] keepY = null,
         int maxIterations = 500, double tolerance = 1e-6)
      {
         // Non-positive limits fall back to 500 iterations and 1e-6; the MaxIterations and
         // Tolerance setters store values as given, without this fallback.
         maxIterations_ = maxIterations > 0 ? maxIterations : 500;
         tolerance_ = tolerance <= 0 ? 1e-6 : tolerance;
         Mode = mode;
         keepX_ = keepX;
         keepY_ = keepY;
      }

      public SparsePls(DoubleMatrix X, DoubleMatrix Y, int numComponents, int[] keepX = null, int[] keepY = null,
         SparsePLSMode mode = SparsePLSMode.Regression,
         int maxIterations = 500, double tolerance = 1e-6)
         : this(mode, keepX, keepY, maxIterations, tolerance)
      {
         // Fits at once, so any argument or constant-column exception from Calculate surfaces from
         // this constructor.
         Calculate(X, Y, numComponents);
      }

      public int[] KeepX
      {
         get { return keepX_; }
         set { keepX_ = value; }
      }

      public int[] KeepY
      {
         get { return keepY_; }
         set { keepY_ = value; }
      }

      public override DoubleMatrix Coefficients
      {
         get
         {
            if (coefficients_ == null)
            {
               // Computed on first read and cached; Calculate nulls the cache so a refit rebuilds
               // it. With P = pLoadings_, C = cMatrix_, Q = qLoadings_ and D the diagonal
               // uLoadings_, the result is P (C^T P)^-1 (D Q^T), an xVar × yVar matrix that works
               // on standardized data.
               DoubleMatrix inverse = NMathFunctions.Inverse(NMathFunctions.TransposeProduct(cMatrix_, pLoadings_));
               DoubleMatrix qLoadingsTranspose = NMathFunctions.Product(uLoadings_, qLoadings_, ProductTransposeOption.TransposeSecond);
               coefficients_ = NMathFunctions.Product(NMathFunctions.Product(pLoadings_, inverse), qLoadingsTranspose);
            }
            return coefficients_;
         }
      }

      public DoubleMatrix XLoadings
      {
         get { return pLoadings_; }
      }

      public DoubleMatrix YLoadings
      {
         get { return qLoadings_; }
      }

      public DoubleMatrix XVariates
      {
         get { return tVariates_; }
      }

      public DoubleMatrix YVariates
      {
         get { return uVariates_; }
      }

      public DoubleMatrix CMatrix
      {
         get { return cMatrix_; }
      }

      public DoubleMatrix CenteredScaledX
      {
         get { return centeredScaledX_; }
      }
      public DoubleMatrix CenteredScaledY
      {
         get { return centeredScaledY_; }
      }

      public SparsePLSMode Mode { get; set; }
      public int NumComponents { get; protected set; }
      public List<Int32> Iterations { get; protected set; }
      public double Tolerance { get { return tolerance_; } set { tolerance_ = value; } }
      public int MaxIterations { get { return maxIterations_; } set { maxIterations_ = value; } }
      public override bool IsGood { get { return goodModelParams_; } }
      public override string Message { get { return message_; } }
      public override DoubleMatrix PredictorScores
      {
         get
         {
            return XVariates;
         }
      }

      public override DoubleMatrix PredictorLoadings
      {
         get
         {
            return XLoadings;
         }
      }

      public override void Calculate(DoubleMatrix X, DoubleMatrix Y, int numComponents)
      {
         // check arguments for validity

         PreCalculationCheck(X, Y, numComponents, keepX_, keepY_);

         // Defaults are written back into keepX_ and keepY_, so a later Calculate with a different
         // numComponents fails the length check unless KeepX and KeepY are reset. With the
         // defaults, every component keeps all columns, kX and kY are 0, and no thresholding
         // happens.
         if (keepX_ == null)
         {
            keepX_ = new int[numComponents]; // elements initialized to 0
            for (int i = 0; i < keepX_.Length; i++)
            {
               keepX_[i] = X.Cols;
            }
         }
         if (this.keepY_ == null)
         {
            keepY_ = new int[numComponents]; // elements initialized to 0
            for (int i = 0; i < keepY_.Length; i++)
            {
               keepY_[i] = Y.Cols;
            }
         }

         // Each flag says whether the matrix has entries to exclude; the pairs are kept for
         // zeroing and for the per-row divisors in ScaledProduct.
         hasXIndices_ = DataTransforms.FindMissingIndices(X, out xIndices_);
         hasYIndices_ = DataTransforms.FindMissingIndices(Y, out yIndices_);

         nObs_ = X.Rows;
         xVar_ = X.Cols;
         yVar_ = Y.Cols;
         NumComponents = numComponents;

         // StandardizeColumns works on these clones, which are kept as CenteredScaledX and
         // CenteredScaledY; the returned means and standard deviations are reused by Predict.
         centeredScaledX_ = (DoubleMatrix)X.Clone();
         centeredScaledY_ = (DoubleMatrix)Y.Clone();

         Tuple<DoubleVector, DoubleVector> meansAndSDevs = DataTransforms.StandardizeColumns(centeredScaledX_);
         xCenters_ = meansAndSDevs.Item1;
         xScales_ = meansAndSDevs.Item2;
         // Array.IndexOf returns the index of the first zero standard deviation, or -1 if there is
         // none.
         int zeroColumn = Array.IndexOf(xScales_.DataBlock.Data, 0.0);
         // Only an exact 0.0 is caught; for example, a constant third column gives zeroColumn 2,
         // and the exception names column 2.
         if (zeroColumn >= 0)
         {
            throw new NMathException(string.Format("X-matrix sparse PLS routine: X-matrix is constant in column {0}", zeroColumn));
         }

         meansAndSDevs = DataTransforms.StandardizeColumns(centeredScaledY_);
         yCenters_ = meansAndSDevs.Item1;
         yScales_ = meansAndSDevs.Item2;
         zeroColumn = Array.IndexOf(yScales_.DataBlock.Data, 0.0);
         if (zeroColumn >= 0)
         {
            throw new NMathException(string.Format("Y-matrix sparse PLS routine: Y-matrix is constant in column {0}", zeroColumn));
         }

         // Iterations gets one entry per component, and clearing coefficients_ makes Coefficients
         // rebuild from the new loadings.
         Iterations = new List<int>();
         coefficients_ = null;
         IterateCalc();
      }

      public override DoubleVector Predict(DoubleVector z)
      {
         // A null input yields null rather than an exception.
         if (z == null) return null;

         // The vector needs one entry per X column seen in Calculate; centeredScaledX_ is set only
         // by Calculate, so a fitted model is needed.
         if (z.Length != centeredScaledX_.Cols)
         {
            throw new MismatchedSizeException("Length of z ({0}) is not appropriate for the calculated model.",
             z.Length, centeredScaledX_.Cols);
         }
         DoubleVector zCentered = DataTransforms.Standardize(z, xCenters_, xScales_);
         // Model:
         //   Y = X Coefficients       (Coefficients.Rows = X.Cols)
         DoubleVector pred = NMathFunctions.Product(new DoubleMatrix(1, zCentered.Length, zCentered.DataBlock), Coefficients).Row(0);
         // Undoes the Y standardization per response: a standardized prediction of 0.5 with Y
         // standard deviation 2 and mean 10 gives 0.5 · 2 + 10 = 11.
         for (int i = 0; i < pred.Length; i++)
            pred[i] = pred[i] * yScales_[i] + yCenters_[i];
         return pred;
      }

      public override DoubleMatrix Predict(DoubleMatrix X)
      {
         // Standardizes every row with the X means and scales from Calculate and multiplies by
         // Coefficients; the loop then rescales the result in place, column by column, with each
         // response's standard deviation and mean.
         DoubleMatrix XCentered = NMathFunctions.Product(DataTransforms.Standardize(X, xCenters_, xScales_), Coefficients);
         for (int col = 0; col < XCentered.Cols; col++)
         {
            double ySD = yScales_[col];
            double yMean = yCenters_[col];
            for (int row = 0; row < XCentered.Rows; row++)
               XCentered[row, col] = (XCentered[row, col]) * ySD + yMean;
         }
         return XCentered;
      }

      public override object Clone()
      {
         // The clone receives the same keepX_ and keepY_ array instances, so element edits through
         // one object's KeepX show in the other; fitted vectors, matrices, Iterations and index
         // pairs are cloned or rebuilt element by element.
         SparsePls clone = new SparsePls(this.Mode, keepX_, keepY_, this.MaxIterations, this.Tolerance);

         clone.message_ = message_;
         clone.goodModelParams_ = goodModelParams_;
         clone.xCenters_ = xCenters_ == null ? null : (DoubleVector)xCenters_.Clone();
         clone.yCenters_ = yCenters_ == null ? null : (DoubleVector)yCenters_.Clone();
         clone.xScales_ = xScales_ == null ? null : (DoubleVector)xScales_.Clone();
         clone.yScales_ = yScales_ == null ? null : (DoubleVector)yScales_.Clone();
         clone.centeredScaledX_ = centeredScaledX_ == null ? null : (DoubleMatrix)centeredScaledX_.Clone();
         clone.centeredScaledY_ = centeredScaledY_ == null ? null : (DoubleMatrix)centeredScaledY_.Clone();
         clone.NumComponents = NumComponents;
         clone.coefficients_ = coefficients_ == null ? null : (DoubleMatrix)coefficients_.Clone();
         clone.pLoadings_ = pLoadings_ == null ? null : (DoubleMatrix)pLoadings_.Clone();
         clone.qLoadings_ = qLoadings_ == null ? null : (DoubleMatrix)qLoadings_.Clone();
         clone.tVariates_ = tVariates_ == null ? null : (DoubleMatrix)tVariates_.Clone();
         clone.uVariates_ = uVariates_ == null ? null : (DoubleMatrix)uVariates_.Clone();
         clone.cMatrix_ = cMatrix_ == null ? null : (DoubleMatrix)cMatrix_.Clone();
         clone.eMatrix_ = eMatrix_ == null ? null : (DoubleMatrix)eMatrix_.Clone();
         clone.fMatrix_ = fMatrix_ == null ? null : (DoubleMatrix)fMatrix_.Clone();
         clone.uLoadings_ = uLoadings_ == null ? null : (DoubleMatrix)uLoadings_.Clone();
         clone.variatesT_ = variatesT_ == null ? null : (DoubleVector)variatesT_.Clone();
         clone.variatesU_ = variatesU_ == null ? null : (DoubleVector)variatesU_.Clone();
         if (Iterations == null)
            clone.Iterations = null;
         else
         {
            clone.Iterations = new List<int>();
            for (int i = 0; i < Iterations.Count; i++)
               clone.Iterations.Add(Iterations[i]);
         }
         clone.nObs_ = nObs_;
         clone.xVar_ = xVar_;
         clone.yVar_ = yVar_;
         clone.hasXIndices_ = hasXIndices_;
         if (xIndices_ != null)
         {
            clone.xIndices_ = new IntPair[xIndices_.Length];
            for (int i = 0; i < xIndices_.Length; i++)
            {
               clone.xIndices_[i] = new IntPair(xIndices_[i].I, xIndices_[i].J);
            }
         }

         clone.hasYIndices_ = hasYIndices_;
         if (yIndices_ != null)
         {
            clone.yIndices_ = new IntPair[yIndices_.Length];
            for (int i = 0; i < yIndices_.Length; i++)
            {
               clone.yIndices_[i] = new IntPair(yIndices_[i].I, yIndices_[i].J);
            }
         }
         return clone;
      }

      // The inner workings of the sparse PLS algorithm.
      private void IterateCalc()
      {
         // 'good model parameters' means that the algorithm converged for every variate.
         goodModelParams_ = true;
         // Make deep copies of the numerically centered and scaled
         // X and Y matrices. These are the matrices that will
         // be modified by the NIPALS algorithm.
         var X = (DoubleMatrix)centeredScaledX_.Clone();
         var Y = (DoubleMatrix)centeredScaledY_.Clone();
         // Per-component working matrices: the deflated X and Y, with excluded entries set to zero
         // when index pairs exist.
         DoubleMatrix Xk = null;
         DoubleMatrix Yk = null;

         // Each component fills one column of these, and uLoadings_ is square in the component
         // count.
         tVariates_ = new DoubleMatrix(nObs_, NumComponents);
         uVariates_ = new DoubleMatrix(nObs_, NumComponents);
         pLoadings_ = new DoubleMatrix(xVar_, NumComponents);
         qLoadings_ = new DoubleMatrix(yVar_, NumComponents);
         cMatrix_ = new DoubleMatrix(xVar_, NumComponents);
         eMatrix_ = new DoubleMatrix(yVar_, NumComponents);
         fMatrix_ = new DoubleMatrix(yVar_, NumComponents);
         uLoadings_ = new DoubleMatrix(NumComponents, NumComponents);
         DoubleSVDecompServer svdServer = new DoubleSVDecompServer();
         for (int nComponent = 0; nComponent < NumComponents; nComponent++)
         {
            // Number of weights the threshold step is asked to drop; for example, xVar_ 10 with
            // keepX_[k] 3 gives kX 7.
            var kX = xVar_ - keepX_[nComponent];
            var kY = yVar_ - keepY_[nComponent];
            // Rebuilt for every component from the deflated X and Y, so earlier deflation is
            // included and the excluded entries are zeroed again.
            Xk = (hasXIndices_ ? SparsePls.SetZeroFromIPairs(X, xIndices_) : X);
            Yk = (hasYIndices_ ? SparsePls.SetZeroFromIPairs(Y, yIndices_) : Y);
            // XProd = Xk^T Yk is xVar × yVar; its first left and right singular vectors seed the
            // weights, and left also serves as the previous X weight vector in the convergence
            // test.
            DoubleMatrix XProd = NMathFunctions.Product(Xk, Yk, ProductTransposeOption.TransposeFirst);
            DoubleSVDecomp lsvd = svdServer.GetDecomp(XProd);
            // Initial estimate of left singular vector of XProd.
            DoubleVector left = lsvd.LeftVector(0);
            // Initial estimate of right singular vector of XProd.
            DoubleVector right = lsvd.RightVector(0);
            // With exclusions, ScaledProduct divides each row's product by the squared norm of
            // left over that row's kept columns; without them, every row shares the divisor
            // left·left.
            if (hasXIndices_)
            {
               variatesT_ = SparsePls.ScaledProduct(xIndices_, Xk, left, transposed: true);
            }
            else
            {
               variatesT_ = NMathFunctions.Product(X, left);
               variatesT_.Scale(1 / NMathFunctions.Dot(left, left));
            }

            // Same construction for the Y score from the first right singular vector; variatesU_
            // feeds the first pass of the inner loop.
            if (hasYIndices_)
            {
               variatesU_ = SparsePls.ScaledProduct(yIndices_, Yk, right, transposed: true);
            }
            else
            {
               variatesU_ = NMathFunctions.Product(Y, right);
               variatesU_.Scale(1.0 / NMathFunctions.Dot(right, right));
            }
            // This is the inner loop- it iterates until convergence of
            // whatever latent variate is being calculated here.
            int iterations = 1;
            // h holds the X weights and a the Y weights; their final values become column k of
            // pLoadings_ and qLoadings_.
            DoubleVector h = null;
            DoubleVector a = null;
            while (true) // forever... actually until we hit one of the below stopping criteria
            {
               // find a vector that maximizes covariance between variatesT_ and variatesU_, subject to
               // the constraint that at least Dimension-keepX_[nComponenet] of its entries be
               // zero.
               if (hasXIndices_)
               {
                  // h = Xk^T u gives each X column's covariance with the current Y score.
                  h = NMathFunctions.TransposeProduct(Xk, variatesU_);
               }
               else
               {
                  h = NMathFunctions.TransposeProduct(X, variatesU_);
               }
               // Thresholding runs only when columns are to be dropped; a kX of 0 leaves every
               // weight in place.
               if (kX != 0)
               {
                  DataTransforms.SoftThreshold(h, kX);
               }

               // After normalizing, the X score is X h, divided per row when entries are excluded.
               DataTransforms.Normalize(h);

               // Project X down into the same subspace as h
               if (hasXIndices_)
               {
                  variatesT_ = SparsePls.ScaledProduct(xIndices_, Xk, h, transposed: true);
               }
               else
               {
                  variatesT_ = NMathFunctions.Product(X, h);
               }

               if (hasYIndices_)
               {
                  // a = Yk^T t mirrors the X step and gives the Y weights from the new X score,
                  // followed by optional thresholding and normalization.
                  a = NMathFunctions.TransposeProduct(Yk, variatesT_);
               }
               else
               {
                  a = NMathFunctions.TransposeProduct(Y, variatesT_);
               }

               if (kY != 0)
               {
                  DataTransforms.SoftThreshold(a, kY);
               }
               DataTransforms.Normalize(a);
               if (hasYIndices_)
               {
                  variatesU_ = SparsePls.ScaledProduct(yIndices_, Yk, a, transposed: true);
               }
               else
               {
                  variatesU_ = NMathFunctions.Product(Y, a);
               }
               // Convergence check.
               if (DataTransforms.SumSquaredDifferences(h, left) < tolerance_ || iterations == maxIterations_)
               {
                  // If the first condition it true, the algorithm converged.
                  if (iterations != maxIterations_)
                     break;

                  // If we're here something bad happened because 2nd condition is true
                  goodModelParams_ = false;
                  message_ = String.Format("NIPALS algorithm did not converge after {0} iterations for latent variable {1}", maxIterations_, nComponent);
                  break;
               }
               // Still converging, so set up for doing the loop again.
               left[Slice.All] = h;
               right[Slice.All] = a;
               ++iterations;
            }
            // Counts passes including the first; a value of 1 means the first refined h already
            // lay within tolerance of the SVD seed.
            Iterations.Add(iterations);
            double tNormSquared = NMathFunctions.Dot(variatesT_, variatesT_);
            // The diagonal entry t·u / t·t regresses the Y score on the X score for this
            // component.
            uLoadings_[nComponent, nComponent] = NMathFunctions.Dot(variatesT_, variatesU_) / tNormSquared;
            DoubleVector qLoadingsTemp = null;
            if (hasXIndices_)
            {
               // X regression vector X^T t / (t·t), with per-column divisors when entries are
               // excluded; it is stored in cMatrix_ and used to deflate X.
               qLoadingsTemp = SparsePls.ScaledProduct(xIndices_, Xk, variatesT_, transposed: false);
            }
            else
            {
               qLoadingsTemp = NMathFunctions.TransposeProduct(X, variatesT_);
               qLoadingsTemp.Scale(1 / tNormSquared);
            }
            // Subtracting t times this vector from X leaves the next component to work on what
            // this one did not explain.
            DataTransforms.SubtractInPlace(X, NMathFunctions.OuterProduct(variatesT_, qLoadingsTemp));
            DoubleVector variatesSecondary = null;
            DoubleVector variatesTDenomSecondary = null;
            // Canonical mode deflates Y by its own score u; Regression mode deflates Y by the X
            // score t, so later Y weights target what t did not predict.
            if (Mode == SparsePLSMode.Canonical)
            {
               if (hasYIndices_)
               {
                  variatesSecondary = SparsePls.ScaledProduct(yIndices_, Yk, variatesU_, transposed: false);
               }
               else
               {
                  variatesSecondary = NMathFunctions.TransposeProduct(Y, variatesU_);
                  variatesSecondary.Scale(1 / NMathFunctions.Dot(variatesU_, variatesU_));
               }
               Y -= NMathFunctions.OuterProduct(variatesU_, variatesSecondary);
            }
            else if (Mode == SparsePLSMode.Regression)
            {
               if (hasYIndices_)
               {
                  variatesTDenomSecondary = SparsePls.ScaledProduct(yIndices_, Yk, variatesT_, transposed: false);
               }
               else
               {
                  variatesTDenomSecondary = NMathFunctions.TransposeProduct(Y, variatesT_);
                  variatesTDenomSecondary.Scale(1 / tNormSquared);
               }
               Y -= NMathFunctions.OuterProduct(variatesT_, variatesTDenomSecondary);
            }
            else
            {
               // Any other mode value throws here, after the first component's inner loop has
               // already run.
               throw new NMathException("Unsupported PLS mode.");
            }
            // stuff the newly calculated latent variate u,t, p and qLoadings
            // into the matrices.
            tVariates_[Slice.All, nComponent] = variatesT_;
            uVariates_[Slice.All, nComponent] = variatesU_;
            pLoadings_[Slice.All, nComponent] = h;
            qLoadings_[Slice.All, nComponent] = a;
            cMatrix_[Slice.All, nComponent] = qLoadingsTemp;
            if (Mode == SparsePLSMode.Regression)
            {
               eMatrix_[Slice.All, nComponent] = variatesTDenomSecondary;
            }
            else if (Mode == SparsePLSMode.Canonical)
            {
               fMatrix_[Slice.All, nComponent] = variatesSecondary;
            }
         }
      }

      // Returns a copy of the matrix with the elements at the given index pairs set to zero.
      private static DoubleMatrix SetZeroFromIPairs(DoubleMatrix matrix, IntPair[] indexArray)
      {
         // Works on a clone so the deflated matrix keeps its values; only the entries named by the
         // pairs change.
         DoubleMatrix retval = (DoubleMatrix)matrix.Clone();
         for (int i = 0; i < indexArray.Length; i++)
         {
            IntPair elem = indexArray[i];
            retval[elem.I, elem.J] = 0;
         }
         return retval;
      }

      // Matrix vector product in which each element is divided by the squared
      // length of the vector restricted to the entries not present in the IntPair array.
      private static DoubleVector ScaledProduct(IntPair[] indexArray, DoubleMatrix mat, DoubleVector vec,
         bool transposed)
      {
         // Get the matrix vector product first
         DoubleVector retval = transposed ? NMathFunctions.Product(mat, vec) : NMathFunctions.TransposeProduct(mat, vec);
         // One entry per output element; the outer product of vec and this vector repeats vec in
         // every column, one column per output element.
         DoubleVector one = new DoubleVector(transposed ? mat.Rows : mat.Cols, 1.0);
         // Calc the outer product of vec and one, set the specified elements
         // to 0 based on IntPairArray contents.
         DoubleMatrix omatrix = NMathFunctions.OuterProduct(vec, one);
         // In the transposed case omatrix is cols × rows, so pair (I, J) is zeroed at [J, I];
         // otherwise it is rows × cols and zeroed at [I, J].
         foreach (IntPair element in indexArray)
         {
            if (transposed)
            {
               omatrix[element.J, element.I] = 0;
            }
            else
            {
               omatrix[element.I, element.J] = 0;
            }
         }
         // Diagonal entry r of omatrix^T omatrix is the sum of squares of vec over the entries
         // kept for output r. For example, vec (1, 2, 2) with column 1 excluded from row 0 gives a
         // divisor of 1 + 4 = 5 for row 0 and 9 for the other rows.
         DoubleMatrix denominator = NMathFunctions.Product(omatrix, omatrix, ProductTransposeOption.TransposeFirst);
         for (int col = 0; col < retval.Length; col++)
         {
            // Only the diagonal is read; with no exclusions, each divisor equals vec·vec, matching
            // the branches that call Scale(1 / Dot(...)).
            retval[col] /= denominator[col, col];
         }

         return retval;
      }

      // Data validation check for the Calculate method
      private void PreCalculationCheck(DoubleMatrix X, DoubleMatrix Y, int numComponents, int[] keepXArray, int[] keepYArray)
      {
         // Runs before the keep defaults are filled in, so null keep arrays skip their checks.
         if (X.Rows != Y.Rows)
         {
            throw new InvalidArgumentException("X and Y matrices must have the same number of rows. " +
               String.Format("In this case X has {0} and Y has {1}", X.Rows, Y.Rows));
         }
         if (numComponents <= 0)
         {
            throw new InvalidArgumentException("numComponents must be larger than zero");
         }
         // numComponents is bounded by X's column count, not by the number of rows.
         if (numComponents > X.Cols)
         {
            throw new InvalidArgumentException(String.Format("numComponents ({0}) can't be greater than number of columns in X ({1}).", numComponents, X.Cols));
         }
         if (keepXArray != null && keepXArray.Length != numComponents)
         {
            throw new InvalidArgumentException(String.Format("KeepXArray length ({0}) doesn't match number of Components ({1}).", keepXArray.Length, numComponents));
         }
         if (keepYArray != null && keepYArray.Length != numComponents)
         {
            throw new InvalidArgumentException(String.Format("KeepYArray length ({0}) doesn't match number of Components ({1}).", keepYArray.Length, numComponents));
         }
         if (keepXArray != null)
         {
            for (int i = 0; i < keepXArray.Length; i++)
            {
               // Only an upper bound is checked; a keep count equal to the column count gives a
               // threshold count of 0 and turns off thresholding for that component.
               if (keepXArray[i] > X.Cols)
               {
                  throw new InvalidArgumentException(String.Format("KeepXArray {0} element {1} greater than columns of X matrix {2}.", i, keepXArray[i], X.Cols));
               }
            }
         }
         if (keepYArray != null)
         {
            for (int j = 0; j < keepYArray.Length; j++)
            {
               if (keepYArray[j] > Y.Cols)
               {
                  throw new InvalidArgumentException(String.Format("KeepYArray {0} element {1} greater than columns of Y matrix {2}.", j, keepYArray[j], Y.Cols));
               }
            }
         }
      }
   }

}
