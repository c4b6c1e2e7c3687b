using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{

  /// <summary>
  /// Supports multiple regression calculations by exposing methods for
  /// estimating the regression parameters, and exposing diagnostics like 
  /// the rank of the predictor variable matrix of the regression model.
  /// </summary>
  /// <remarks>
  /// <para>For more information see the <a href="../../NMathStatsUsersGuide.pdf">
  /// NMath Stats User's Guide</a>.
  /// </para>
  /// </remarks>
  public interface IRegressionCalculation : ICloneable
  {

    /// <summary>
    /// Determines whether the rank estimate is available. 
    /// </summary>
    /// <value>
    /// <b>true</b> if the rank estimate is available; otherwise, <b>false</b>.
    /// </value>
    /// <remarks>
    /// <para>If the <see cref="CalculateParameters(DoubleMatrix, DoubleVector)"/>
    /// method has not yet been called <b>RankAvailable</b> is false and calling
    /// the <see cref="Rank"/> property will throw an exception.</para>
    /// <para>It is possible for a specific implementation of this interface to
    /// not produce the rank estimate, in which cases <b>RankAvailable</b> will
    /// always be <b>false</b> and the calls to <see cref="Rank"/> will always 
    /// throw an exception.</para>
    /// </remarks>
    bool RankAvailable { get; }

    /// <summary>
    /// The rank estimate the predictor matrix 
    /// </summary>
    /// <value>
    /// The rank estimate the predictor matrix .
    /// </value>
    /// <remarks>
    /// If the rank estimate is not available, accessing this property will throw an exception.
    /// </remarks>
    int Rank { get; }

    /// <summary>
    /// Determines whether the XTXInv matrix is available.
    /// </summary>
    /// <value>
    /// <b>true</b> if the XTXInv matrix is available; otherwise, <b>false</b>.
    /// </value>
    /// <remarks>
    /// <para><see cref="XTXInv"/> is the inverse of the transpose of the 
    /// predictor matrix times itself.</para>
    /// <para>If the <see cref="CalculateParameters(DoubleMatrix, DoubleVector)"/>
    /// method has not yet been called <b>XTXInvAvailable</b> is false and 
    /// calling the <see cref="XTXInv"/> property will throw an exception.</para>
    /// <para>It is possible for a specific implementation of this interface to
    /// not produce the <b>XTXInv</b> matrix, in which cases <b>XTXInvAvailable</b>
    /// will always be <b>false</b> and the calls to <see cref="XTXInv"/> will 
    /// always throw an exception.</para>
    /// </remarks>
    bool XTXInvAvailable { get; }

    /// <summary>
    /// The inverse of the transpose of the predictor matrix times
    /// itself.
    /// </summary>
    /// <value>
    /// The inverse of the transpose of the predictor matrix times
    /// itself.
    /// </value>
    /// <remarks>
    /// The <b>XTXInv</b> matrix is the inverse of the transpose of the
    /// predictor matrix times itself. If
    /// the <see cref="CalculateParameters(DoubleMatrix, DoubleVector)"/>
    /// method has not yet been called, accessing this property will throw an
    /// exception.
    /// </remarks> 
    DoubleMatrix XTXInv { get; }

    /// <summary>
    /// Calculates regression parameters given a predictor matrix and response
    /// vector.
    /// </summary>
    /// <param name="predictorMatrix">The predictor matrix</param>
    /// <param name="observations">The response vector</param>
    /// <returns>The calculated regression parameters</returns>
    DoubleVector
      CalculateParameters( DoubleMatrix predictorMatrix, DoubleVector observations );

    /// <summary>
    /// Calculates regression parameters given a predictor matrix and response
    /// vector, where <paramref name="dataCleansed"/> is <b>true</b> indicates 
    /// whether or not the predictor matrix and response vector have
    /// already been validated and cleansed.
    /// </summary>
    /// <param name="predictorMatrix">The predictor matrix</param>
    /// <param name="observations">The response vector</param>
    /// <param name="dataCleansed"><b>true</b> iff the predictor matrix and
    /// response vector has been cleansed.</param>
    /// <returns>The calculated regression parameters</returns>
    DoubleVector
      CalculateParameters( DoubleMatrix predictorMatrix, DoubleVector observations,
                          bool dataCleansed );

  }
}
