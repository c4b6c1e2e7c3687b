using System;
using System.Collections.Generic;

namespace CenterSpace.NMath.Stats
{
  // The library's named string resources. Their texts are written here from each member's
  // name and its callers; format strings keep the placeholders their callers fill.
  // ResourceStrings.Messages is a stand-in for a hidden numbered string table: it returns a
  // neutral text for each id and reproduces none of the original texts.

  /// <summary>
  /// Report texts and messages of the hypothesis tests and the regression.
  /// </summary>
  internal static class NMathStatsResources
  {
    internal const string AcceptHyp = "Do not reject H_0";
    internal const string AgainstMean = "versus the null hypothesis of no mean difference";
    internal const string And = " and ";
    internal const string AtSigLevel = " at the alpha = ";
    internal const string CantRemoveObservations = "Cannot remove {1} observations starting at row {0}.";
    internal const string CantRemovePredictors = "Cannot remove {1} predictors starting at column {0}.";
    internal const string ConfidenceLimits = " confidence limits are ";
    internal const string DegreesOfFreedom = " with degrees of freedom = ";
    internal const string DependentRandomSamples = "   Two-Sample Paired T-Test on dependent random samples";
    internal const string HypothesesLeft = "For a hypothesis test with alternative hypothesis H_1 : mu_d < 0";
    internal const string HypothesesRight = "For a hypothesis test with alternative hypothesis H_1 : mu_d > 0";
    internal const string HypothesesTwoSided = "For a hypothesis test with alternative hypothesis H_1 : mu_d =/= 0";
    internal const string IDFColNonNumeric = "The data columns must hold numeric values.";
    internal const string InvalidArgAlt = "Invalid alternative hypothesis type.";
    internal const string LeftCriticalValue = "the critical value lies in the left tail";
    internal const string NoNonMissingVals = "The data contain no pair of non-missing values.";
    internal const string NormallyDistributedPop = "The paired differences are a sample from a normally distributed population";
    internal const string ObservedPredictorObservedValueMismatch = "The number of rows of observed predictor values does not match the number of observations.";
    internal const string ObservedPredictorSizeMismatch = "The number of observed predictor values does not match the number of predictors.";
    internal const string PredictorSizeMismatch = "The predictor values do not match the size of the regression matrix.";
    internal const string PValue = "p-value = ";
    internal const string RejectHyp = "Reject H_0";
    internal const string RightCriticalValue = "the critical value lies in the right tail";
    internal const string SampleMean = "sample mean of the differences = ";
    internal const string SampleSize = "sample size = ";
    internal const string SampleStd = "sample standard deviation of the differences = ";
    internal const string TStatistic = "T = ";
    internal const string TwoSidedCriticalValue = "the critical values lie in both tails";
    internal const string ZeroLenIntVec = "The integer data vectors must not be empty.";
  }

  /// <summary>
  /// Messages of the descriptive statistics on data-frame columns.
  /// </summary>
  internal static class ResourceStrings
  {
    internal const string CannotComputeGeometricMeanOnColumn = "Cannot compute the geometric mean of a non-numeric column.";
    internal const string CannotComputeHarmonicMeanOnColumn = "Cannot compute the harmonic mean of a non-numeric column.";
    internal const string CannotComputeMaxIndexOnColumn = "Cannot compute the index of the maximum of a non-numeric column.";
    internal const string CannotComputeMaxOnColumn = "Cannot compute the maximum of a non-numeric column.";
    internal const string CannotComputeMaxValueOnColumn = "Cannot compute the maximum value of a non-numeric column.";
    internal const string CannotComputeMeanOnColumn = "Cannot compute the mean of a non-numeric column.";
    internal const string CannotComputeNaNGeometricMeanOnColumn = "Cannot compute the NaN-ignoring geometric mean of a non-numeric column.";
    internal const string CannotComputeNaNHarmonicMeanOnColumn = "Cannot compute the NaN-ignoring harmonic mean of a non-numeric column.";
    internal const string CannotComputeNaNMaxIndexOnColumn = "Cannot compute the NaN-ignoring index of the maximum of a non-numeric column.";
    internal const string CannotComputeNaNMaxValueOnColumn = "Cannot compute the NaN-ignoring maximum value of a non-numeric column.";
    internal const string CannotComputeNaNMeanOnColumn = "Cannot compute the NaN-ignoring mean of a non-numeric column.";
    internal const string CannotComputeWeightedMeanOnColumn = "Cannot compute the weighted mean of a non-numeric column.";
    internal const string ColumnMustNotBeAllNaNs = "The column must not hold only NaN values.";
    internal const string DataMustContainAtLeastOneValue = "The data must contain at least one value.";
    internal const string DataMustNotBeAllNaNs = "The data must not be all NaN values.";
    internal const string DataMustNotBeEmpty = "The data must not be empty.";
    internal const string ShapesMustMatch = "The data and the weights must have the same length.";

    /// <summary>
    /// The numbered string table. Its texts are hidden in the original build and are not
    /// reproduced: every id gives the neutral text "message " followed by the id.
    /// </summary>
    internal static class Messages
    {
      internal static string GetString( int id )
      {
        return "message " + id;
      }
    }
  }

  /// <summary>
  /// Messages of the conditional sums, moments and special functions.
  /// </summary>
  internal static class StatsStrings
  {
    internal const string CentralMomentFormatException = "Cannot compute the central moment: the column holds a value that is not numeric.";
    internal const string ContinuedFractionComputationFailure = "The continued fraction did not converge within ";
    internal const string ContinuedFractionIterations = " iterations.";
    internal const string IfParmsMustBeSameSize = "The data and the values to sum must have the same size.";
    internal const string InvalidArgumentGamma = "The incomplete gamma function needs x >= 0 and a > 0.";
    internal const string MustBeNonnegative = "The argument must be nonnegative.";
    internal const string NaNSumIfFormatException = "Cannot compute the NaN-ignoring conditional sum: a value is not numeric.";
    internal const string NoConvergenceOfContinuedFraction = "The continued fraction of the incomplete gamma function did not converge.";
    internal const string NoConvergenceOfSeries = "The series of the incomplete gamma function did not converge.";
    internal const string SumIfFormatException = "Cannot compute the conditional sum: a value is not numeric.";
    internal const string xMustBeInRange = "x must be in the range [0,1] (x = ";
  }

  /// <summary>
  /// Messages of the covariance, decile, Durbin-Watson and Fisher's exact test functions.
  /// </summary>
  internal static class StringResources
  {
    internal const string AllValuesAreMissing = "All values are missing.";
    internal const string DataMatrixEmpty = "The data matrix needs more than one row.";
    internal const string DataTypeMustBeNumeric = "The data type must be numeric";
    internal const string DecileNotInBounds = "The decile must be between 0 and 10.";
    internal const string FishersExactTestDataTableMustBeTwoRowTwoColumn = "Fisher's exact test needs a data table of two rows and two columns.";
    internal const string StatsNeedsAtLeastTwoValues = "The statistic needs at least two values.";
    internal const string ValueNotBetweenNegativeOneAndOne = "The value must be between -1 and 1.";
  }

  /// <summary>
  /// Messages of the von Neumann ratio, the initial centers, the correlated inputs and the
  /// data conversion failures.
  /// </summary>
  internal static class Resources
  {
    internal const string ConvertToNumericError = "A value cannot be converted to a number.";
    internal const string DataConversionPrefix = "Cannot convert data to ";
    internal const string DataConversionSeparator = ": ";
    internal const string InfinityGeneratingCorrelationMatrix = "Infinity generated in correlation matrix at row {0}, column {1}.";
    internal const string InfinityGeneratingMean = "Infinity generated in mean at index {0}.";
    internal const string InvalidCount = "The number of centers must be between 1 and ";
    internal const string InvalidDesiredCorrelation = "The desired correlation, {0}, must be between -1 and 1.";
    internal const string NaNGeneratingCorrelationMatrix = "NaN generated in correlation matrix at row {0}, column {1}.";
    internal const string NaNGeneratingMean = "NaN generated in mean at index {0}.";
    internal const string ObservationsInInput = ", the number of observations in the input.";
    internal const string SampleSize1 = "The sample size must be at least 2.";
  }

  /// <summary>
  /// Messages of the NaN-ignoring correlation and covariance of two columns.
  /// </summary>
  internal static class S
  {
    internal const string _all_but_1_or_less_pairs_zero_or_nan_ = "All but one or fewer pairs are zero or NaN.";
    internal const string _data_is_empty_ = "The data is empty.";
    internal const string _data1_and_data2_not_same_length_ = "data1 and data2 are not the same length.";
    internal const string _data2_must_be_convertible_to_a_double_ = "data2 must be convertible to a double.";
    internal const string _no_non_nan_pairs_ = "There are no pairs without NaN.";
    internal const string _only_one_non_nan_pair_ = "There is only one pair without NaN.";
  }

  /// <summary>
  /// Length mismatch messages of the distances and the columns.
  /// </summary>
  internal static class StatsMsg
  {
    internal const string ArrayLengthError = "The arrays must have the same length.";
    internal const string VectorLengthError = "The vectors must have the same length.";
  }

  /// <summary>
  /// Messages of the one-sample t test.
  /// </summary>
  internal static class ExceptionMessages
  {
    internal const string INVALID_HYPOTHESIS_TYPE = "Invalid hypothesis type.";
    internal const string N_2_SAMPLE_SIZE = "The sample size must be at least 2.";
    internal const string ZERO_SEM = "The standard error of the mean is zero.";
  }

  /// <summary>
  /// Shared constants: the column separator of a printed column and the property key of a
  /// date column's format.
  /// </summary>
  internal static class Globals
  {
    internal const string DateFormatHeader = "DateFormat";
    internal const string Tab = "\t";
  }

  /// <summary>
  /// Header of a printed dictionary.
  /// </summary>
  internal static class ConstString
  {
    internal const string DICTIONARY = "Dictionary";
  }

  /// <summary>
  /// Messages of the medians and weighted medians, looked up by key.
  /// </summary>
  internal static class Locale
  {
    static readonly Dictionary<string, string> texts_ = new Dictionary<string, string>
    {
      { "ERROR_NAN_COLUMN", "The column must not hold only NaN values." },
      { "ERROR_NONNUMERIC_COLUMN", "The column must be numeric." },
      { "ERROR_ZERO_LENGTH_COLUMN", "The column must not be empty." },
      { "ERROR_ZERO_LENGTH_VECTOR", "The vector must not be empty." },
      { "ERROR_WEIGHTED_MEDIAN_CANNOT_HAVE_NEGATIVE_WEIGHTS", "The weighted median cannot have negative weights." },
      { "ERROR_WEIGHTED_MEDIAN_INPUT_ARRAYS_LENGTHS_MUST_BE_EQUAL", "The data and the weights of the weighted median must have equal lengths." },
      { "ERROR_WEIGHTED_MEDIAN_WEIGHTS_CANNOT_BE_ALL_ZERO", "The weights of the weighted median cannot all be zero." },
    };

    /// <summary>
    /// The text for key; an unknown key gives the key itself.
    /// </summary>
    internal static string GetString( string key )
    {
      string text;
      return texts_.TryGetValue( key, out text ) ? text : key;
    }
  }
}

namespace CenterSpace.NMath.Stats.Properties
{
  /// <summary>
  /// Messages of the data-frame columns.
  /// </summary>
  internal static class Resources
  {
    internal const string CannotConvertHeaderName = "Cannot convert column ";
    internal const string InvalidBoolValue = "The value cannot be converted to the column's type.";
    internal const string MismatchedSizes = "The columns must have the same size.";
    internal const string ToIntArray = " to an int array.";
    internal const string UnconvertableValue = "A value of the column cannot be converted to a number.";
  }
}

namespace App.Numerics.Properties
{
  /// <summary>
  /// Messages of the data transforms.
  /// </summary>
  internal static class ExceptionMessages
  {
    internal const string BadXDimensions = "The length of the centering or scaling vector does not match the data.";
    internal const string MismatchedDimensions = "The matrices must have the same dimensions.";
    internal const string SequencesDifferentSize = "The sequences must have the same size.";
    internal const string ZeroStride = "The stride must not be zero.";
  }
}
