/*
 * Builds a two-way ANOVA table for unbalanced data from sums of squares already computed for
 * factor A, factor B and their interaction, plus a linear regression ANOVA that supplies the error
 * and total figures. Each constructor stores the parameter order and uses its text as the table
 * name. It then adds one row for each factor that was supplied, and an interaction row when one is
 * present. Last it appends the error row and then the total row, using AddAnovaRowForFactor and
 * AddRow from the base table.
 */
using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    public class TwoWayAnovaUnbalancedTable : TwoWayAnovaTable
    {
        public TwoWayAnovaUnbalancedTable()
        {
        }

        /// <summary>
        /// Takes one sum of squares per term. The degrees of freedom are counted here from the
        /// number of factor levels.
        /// </summary>
        public TwoWayAnovaUnbalancedTable(Tuple<Factor, double> factorAandSumSquares,
          Tuple<Factor, double> factorBandSumSquares,
          double interactionSumOfSquares,
          TwoWayAnovaUnbalanced.ParameterOrder coefficientOrder, LinearRegressionAnova lrAnova)
            : this()
        {
            Name = coefficientOrder.ToString();
            CoefficientOrder = coefficientOrder;

            int numberOfParametersInA = factorAandSumSquares != null ? factorAandSumSquares.Item1.NumberOfLevels - 1 : 0;
            int numberOfParametersInB = factorBandSumSquares != null ? factorBandSumSquares.Item1.NumberOfLevels - 1 : 0;
            // Each factor contributes its level count minus one, and a missing factor contributes
            // zero. For example, A with 3 levels and B with 4 gives 2 and 3, so the interaction
            // has 2 * 3 = 6.
            int numberOfParametersInInteraction = numberOfParametersInA * numberOfParametersInB;

            Factor factor;
            double sumOfSquaresValue;
            if (factorAandSumSquares != null)
            {
                factor = factorAandSumSquares.Item1;
                sumOfSquaresValue = factorAandSumSquares.Item2;

                AddAnovaRowForFactor(sumOfSquaresValue,
                  numberOfParametersInA, lrAnova, factor.Name);
            }

            if (factorBandSumSquares != null)
            {
                factor = factorBandSumSquares.Item1;
                sumOfSquaresValue = factorBandSumSquares.Item2;

                AddAnovaRowForFactor(sumOfSquaresValue,
                  numberOfParametersInB, lrAnova, factor.Name);
            }

            // A NaN interaction sum of squares signals that there is no interaction term, so no
            // interaction row is added.
            if (!Double.IsNaN(interactionSumOfSquares))
            {
                AddAnovaRowForFactor(interactionSumOfSquares,
                  numberOfParametersInInteraction, lrAnova, InteractionRowKey);
            }

            double sumOfSquares = lrAnova.ResidualSumOfSquares;
            int degreesOfFree = lrAnova.ErrorDegreesOfFreedom;
            // The error mean square is the residual sum of squares divided by the error degrees of
            // freedom. For example, 120 over 40 gives 3.
            double meanSquare = sumOfSquares / degreesOfFree;
            // The error row's two trailing columns are filled with the numeric missing value.
            DataFrame dataRow = AddRow(ErrorRowKey, degreesOfFree, sumOfSquares,
              meanSquare, StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue);

            // The total row adds error and model degrees of freedom, for example 40 + 11 = 51, and
            // adds the residual and regression sums of squares. Every column after the sum of
            // squares is missing.
            dataRow = AddRow(TotalRowKey,
              lrAnova.ErrorDegreesOfFreedom + lrAnova.ModelDegreesOfFreedom,
              lrAnova.ResidualSumOfSquares + lrAnova.RegressionSumOfSquares,
              StatsSettings.NumericMissingValue,
              StatsSettings.NumericMissingValue,
              StatsSettings.NumericMissingValue);
        }

        /// <summary>
        /// Takes each term's sums of squares as a vector. It counts no degrees of freedom itself
        /// and passes each vector to the vector overload of AddAnovaRowForFactor.
        /// </summary>
        public TwoWayAnovaUnbalancedTable(Tuple<Factor, DoubleVector> factorAandSumSquares,
          Tuple<Factor, DoubleVector> factorBandSumSquares,
          DoubleVector interactionSumOfSquares,
          TwoWayAnovaUnbalanced.ParameterOrder coefficientOrder, LinearRegressionAnova lrAnova)
            : this()
        {
            Name = coefficientOrder.ToString();
            CoefficientOrder = coefficientOrder;

            DoubleVector sumOfSquares = null;
            Factor factor = null;
            if (factorAandSumSquares != null)
            {
                sumOfSquares = factorAandSumSquares.Item2;
                factor = factorAandSumSquares.Item1;

                AddAnovaRowForFactor(sumOfSquares,
                  lrAnova, factor.Name);
            }

            if (factorBandSumSquares != null)
            {
                sumOfSquares = factorBandSumSquares.Item2;
                factor = factorBandSumSquares.Item1;

                AddAnovaRowForFactor(sumOfSquares,
                  lrAnova, factor.Name);
            }

            // The interaction row is added only when the vector is non-null and has at least one
            // element.
            if (interactionSumOfSquares != null)
            
                if (interactionSumOfSquares.Length > 0)
                {
                    AddAnovaRowForFactor(interactionSumOfSquares,
                      lrAnova, InteractionRowKey);
                }

            double sumOfModelSquares = lrAnova.ResidualSumOfSquares;
            int degreesOfFree = lrAnova.ErrorDegreesOfFreedom;
            double meanSquare = sumOfModelSquares / degreesOfFree;
            DataFrame dataRow = AddRow(ErrorRowKey, degreesOfFree, sumOfModelSquares,
              meanSquare, StatsSettings.NumericMissingValue, StatsSettings.NumericMissingValue);

            dataRow = AddRow(TotalRowKey,
              lrAnova.ErrorDegreesOfFreedom + lrAnova.ModelDegreesOfFreedom,
              lrAnova.ResidualSumOfSquares + lrAnova.RegressionSumOfSquares,
              StatsSettings.NumericMissingValue,
              StatsSettings.NumericMissingValue,
              StatsSettings.NumericMissingValue);
        }

        /// <summary>
        /// Builds the table without an interaction term by passing null, which the vector
        /// constructor skips.
        /// </summary>
        public TwoWayAnovaUnbalancedTable(Tuple<Factor, DoubleVector> factorAandSumSquares,
          Tuple<Factor, DoubleVector> factorBandSumSquares,
          TwoWayAnovaUnbalanced.ParameterOrder coefficientOrder, LinearRegressionAnova lrAnova)
            : this(factorAandSumSquares, factorBandSumSquares, null, coefficientOrder, lrAnova)
        {
        }

        /// <summary>
        /// Holds the parameter order. Because the setter is private, only the constructors assign
        /// it.
        /// </summary>
        TwoWayAnovaUnbalanced.ParameterOrder coefficientOrder;
        public TwoWayAnovaUnbalanced.ParameterOrder CoefficientOrder 
        {
            get { return coefficientOrder; }
            private set { coefficientOrder = value; }
        }
    }
}
