using System;
using System.Linq;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
   /// <summary>
   /// Contains static methods collected under the NMath Stats <see cref="CenterSpace.NMath.Stats.StatsNamespaceDoc">namespace</see>.
   /// </summary>
   public partial class StatsFunctions : NMathFunctions
   {
      #region Statistics

      /// <summary>
      /// Returns the mean deviation of the data. The mean deviation is defined as
      /// (1/n)*Sum[abs(data-mean)], where n is the number of input elements.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Mean deviation of the data.</returns>
      /// <remarks>
      /// <para>The column's missing value is not considered a missing value. It is
      /// included in the mean deviation calculation.
      /// </para>
      /// 
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="NaNMeanDeviation(IDFColumn)"/>
      /// <seealso cref="NaNMeanDeviation(DoubleVector)"/>
      /// <seealso cref="NaNMeanDeviation(double[])"/>
      public static double MeanDeviation(IDFColumn data)
      {
         // An empty column would make the mean 0/0, so it is rejected before any sums are taken.
         if (data.Count == 0)
         {
            throw new InvalidArgumentException(Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         // The mean must be known before the absolute deviations can be summed, so every branch
         // makes two passes over the data.
         double sum = 0.0;

         // Numeric and integer columns are read through their typed indexers. Any other column
         // type is converted element by element, so string columns go through ConvertToDouble.
         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;

            for (int i = 0; i < column.Count; i++)
            {
               sum += column[i];
            }

            double mean = sum / column.Count;

            sum = 0.0;
            for (int i = 0; i < column.Count; i++)
            {
               sum += Math.Abs(column[i] - mean);
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;

            for (int i = 0; i < column.Count; i++)
            {
               sum += column[i];
            }

            double mean = sum / column.Count;

            sum = 0.0;
            for (int i = 0; i < column.Count; i++)
            {
               sum += Math.Abs(column[i] - mean);
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  sum += ConvertToDouble(data[i]);
               }

               double mean = sum / data.Count;

               sum = 0.0;
               for (int i = 0; i < data.Count; i++)
               {
                  sum += Math.Abs(ConvertToDouble(data[i]) - mean);
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"),
                  DoubleType, e);
            }

         }

         // Every branch leaves the summed absolute deviations in sum, so a single division by the
         // full count finishes all three. Example: {1,2,6} has a mean of 3 and deviations 2+1+3 =
         // 6, which gives 2.
         return (sum / data.Count);
      }

      /// <summary>
      /// Returns the mean deviation of the non-NaN data. The mean deviation is
      /// defined as  (1/n)*Sum[abs(data-mean)], where n is the number of
      /// input elements.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Mean deviation of the non-NaN data.</returns>
      /// 
      /// <seealso cref="MeanDeviation(IDFColumn)"/>
      /// <seealso cref="NaNMeanDeviation(DoubleVector)"/>
      /// <seealso cref="NaNMeanDeviation(double[])"/>
      public static double NaNMeanDeviation(DoubleVector data)
      {
         int n = 0;
         // The mean is taken over the non-NaN entries only, and n counts the same entries, so NaN
         // values affect neither the centre nor the divisor.
         double mean = NaNMean(data);
         double sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               sum += Math.Abs(data[i] - mean);
               n++;
            }
         }

         return sum / n;
      }

      /// <summary>
      /// Returns the mean deviation of the non-NaN data. The mean deviation is
      /// defined as  (1/n)*Sum[abs(data-mean)], where n is the number of
      /// input elements.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Mean deviation of the non-NaN data.</returns>
      /// 
      /// <seealso cref="NaNMeanDeviation(IDFColumn)"/>
      /// <seealso cref="NaNMeanDeviation(DoubleVector)"/>
      /// <seealso cref="MeanDeviation(double[])"/>
      public static double NaNMeanDeviation(double[] data)
      {
         // count includes only non-NaN entries, so the mean and the final divisor both ignore NaN
         // values. Example: {1, NaN, 3} has a mean of 2 and a result of (1+1)/2 = 1.
         int count = 0;
         double sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               sum += data[i];
               count++;
            }
         }

         double mean = sum / count;

         sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               sum += Math.Abs(data[i] - mean);
            }
         }

         // An array that is all NaN, or empty, leaves count at zero and is rejected instead of
         // returning NaN.
         if (count == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_NAN_COLUMN"));
         }

         return sum / count;
      }

      /// <summary>
      /// Returns the mean deviation of the non-NaN data. The mean deviation is
      /// defined as  (1/n)*Sum[abs(data-mean)], where n is the number of
      /// input elements.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Mean deviation of the non-NaN data.</returns>
      /// 
      /// <remarks>
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// 
      /// <seealso cref="MeanDeviation(IDFColumn)"/>
      /// <seealso cref="NaNMeanDeviation(DoubleVector)"/>
      /// <seealso cref="NaNMeanDeviation(double[])"/>
      public static double NaNMeanDeviation(IDFColumn data)
      {
         // Unlike MeanDeviation, entries the column flags as missing are skipped in both passes
         // and in the count.
         int count = 0;
         double sum = 0.0;
         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  sum += column[i];
                  count++;
               }
            }

            double mean = sum / count;

            sum = 0.0;
            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  sum += Math.Abs(column[i] - mean);
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;
            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  sum += column[i];
                  count++;
               }
            }

            double mean = sum / count;

            sum = 0.0;
            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  sum += Math.Abs(column[i] - mean);
               }
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (!data.IsMissing(i))
                  {
                     sum += ConvertToDouble(data[i]);
                     count++;
                  }
               }

               double mean = sum / count;

               sum = 0.0;
               for (int i = 0; i < data.Count; i++)
               {
                  if (!data.IsMissing(i))
                  {
                     sum += Math.Abs(ConvertToDouble(data[i]) - mean);
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"),
                  DoubleType, e);
            }
         }

         // A column whose entries are all missing, or that has no entries at all, leaves count at
         // zero and is rejected.
         if (count == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_NAN_COLUMN"));
         }

         return sum / count;
      }

      /// <summary>
      /// Returns the weighted median of the given data
      /// array.
      /// </summary>
      /// <returns>Weighted median</returns>
      public static double WeightedMedian(DoubleVector data, DoubleVector weights)
      {
         // Weights pair with data values by position, so both inputs must be the same length.
         if (data.Length != weights.Length)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_INPUT_ARRAYS_LENGTHS_MUST_BE_EQUAL"));
         }

         double wsum = Sum(weights);
         // The total weight sets the halfway mark, so an all-zero set of weights leaves no mark to
         // cross.
         if (wsum == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_WEIGHTS_CANNOT_BE_ALL_ZERO"));
         }

         // Negative weights would let the running total fall, so it could cross the halfway mark
         // more than once.
         bool anyNegativeWeights = weights.Any(w => w < 0.0);
         if (anyNegativeWeights)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_CANNOT_HAVE_NEGATIVE_WEIGHTS"));
         }

         double maxw = NMathFunctions.MaxValue(weights);
         double halfWeight = 0.5 * wsum;

         int j = 0;
         bool found = false;
         Tuple<double, double, int>[] indexedWeights = new Tuple<double, double, int>[weights.Length];
         for (int i = 0; i < weights.Length; i++)
         {
            indexedWeights[i] = new Tuple<double, double, int>(data[i], weights[i], i);
            // A single weight above half the total is the weighted median by itself, and no
            // sorting or accumulation is needed. Since the weights are non-negative, at most one
            // weight can exceed half of their sum.
            if (weights[i] > halfWeight)
            {
               if (weights[i] == maxw)
               {
                  j = i;
                  found = true;
               }
            }
         }

         // Tuple comparison sorts by data value first, then by weight, then by original index, so
         // the cumulative walk below visits the values in ascending order.
         Array.Sort(indexedWeights);

         double cumulativeWeight = 0.0;
         if (!found)
         {
            // Walks the sorted values, adding their weights until the running total first passes
            // half the total weight. On exit, j - 1 is the element that crossed the halfway mark.
            // Example: data {1,2,3,4} with weights all 1 gives a total of 4 and a half of 2, and
            // the loop stops with j = 3 and a running total of 3.
            do
            {
               cumulativeWeight += indexedWeights[j].Item2;
               j++;
            } while (cumulativeWeight <= halfWeight);

            // Handles a running total that lands exactly on half the weight, as when the
            // weights are evenly split. The result is then the midpoint of two neighbouring
            // sorted values. With the example above, 3 - 1 == 2, so the result is 0.5 * (3 + 2)
            // = 2.5.
            if (cumulativeWeight - indexedWeights[j - 1].Item2 == halfWeight)
            {
               return 0.5 * (indexedWeights[j - 1].Item1 + indexedWeights[j - 2].Item1);
            }

            // Example: data {1,2,3} with weights {1,2,2} has a total of 5 and a half of 2.5. No
            // single weight exceeds 2.5, so the walk stops at j = 2 and returns 2.
            return indexedWeights[j - 1].Item1;
         }
         else
         {
            // j still holds the unsorted index from the first loop, so the value comes from the
            // caller's array rather than from the sorted tuples.
            return data[j];
         }
      }

      /// <summary>
      /// Returns the weighted median of the given data
      /// array.
      /// </summary>
      /// <returns>Weighted median</returns>
      public static double WeightedMedian(double[] data, double[] weights)
      {
         if (data.Length != weights.Length)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_INPUT_ARRAYS_LENGTHS_MUST_BE_EQUAL"));
         }

         double wsum = Sum(new DoubleVector(weights));
         if (wsum == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_WEIGHTS_CANNOT_BE_ALL_ZERO"));
         }

         bool anyNegativeWeights = weights.Any(w => w < 0.0);
         if (anyNegativeWeights)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_WEIGHTED_MEDIAN_CANNOT_HAVE_NEGATIVE_WEIGHTS"));
         }

         double maxw = NMathFunctions.MaxValue(new DoubleVector(weights));
         double halfWeight = 0.5 * wsum;

         int j = 0;
         bool found = false;
         Tuple<double, double, int>[] indexedWeights = new Tuple<double, double, int>[weights.Length];
         for (int i = 0; i < weights.Length; i++)
         {
            indexedWeights[i] = new Tuple<double, double, int>(data[i], weights[i], i);
            // Only a single weight above half the total is taken at once as the weighted median.
            // With non-negative weights, at most one weight can qualify.
            if (weights[i] > halfWeight && weights[i] == maxw)
            {
               j = i;
               found = true;
            }
         }

         // Tuple comparison sorts by data value first, then by weight, then by original index, so
         // the walk below visits the values in ascending order.
         Array.Sort(indexedWeights);

         double cumulativeWeight = 0.0;
         if (!found)
         {
            // Adds weights in sorted order until the running total first exceeds half the total
            // weight. j - 1 is then the element that crossed the mark.
            do
            {
               cumulativeWeight += indexedWeights[j].Item2;
               j++;
            } while (cumulativeWeight <= halfWeight);

            // A running total that meets half the weight exactly means the median lies between
            // two neighbouring sorted values, so their midpoint is returned.
            if (cumulativeWeight - indexedWeights[j - 1].Item2 == halfWeight)
            {
               return 0.5 * (indexedWeights[j - 1].Item1 + indexedWeights[j - 2].Item1);
            }

            return indexedWeights[j - 1].Item1;
         }
         else
         {
            // j is the unsorted index found in the first loop, so the caller's array is read
            // directly.
            return data[j];
         }
      }

      /// <summary>
      /// Returns the median of the data.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median of the data.</returns>
      /// <remarks>
      /// <para>The column's missing value is not considered a missing value. It is
      /// included in the median calculation.
      /// </para>
      /// 
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="NaNMedian(IDFColumn)"/>
      /// <seealso cref="NaNMedian(DoubleVector)"/>
      /// <seealso cref="NaNMedian(double[])"/>
      public static double Median(IDFColumn data)
      {
         // An empty column is rejected here rather than being passed on to the median routine.
         if (data.Count == 0)
         {
            throw new InvalidArgumentException(Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         if (data is DFNumericColumn)
         {
            // Numeric and integer columns are copied out whole. Other column types are converted
            // one element at a time so that a parse failure can be reported as a
            // DataConversionException.
            return NMathFunctions.Median(data.ToDoubleArray(), false);
         }
         else if (data is DFIntColumn)
         {
            return NMathFunctions.Median(data.ToIntArray(), false);
         }
         else
         {
            double[] tempArray = new double[data.Count];
            for (int i = 0; i < tempArray.Length; i++)
            {
               try
               {
                  tempArray[i] = ConvertToDouble(data[i]);
               }
               catch (FormatException e)
               {
                  throw new DataConversionException(
                     Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
               }
            }

            return NMathFunctions.Median(tempArray, false);
         }
      }

      /// <summary>
      /// Returns the median of the non-NaN data.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median of the non-NaN data.</returns>
      /// 
      /// <remarks>
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// 
      /// <seealso cref="Median(IDFColumn)"/>
      /// <seealso cref="NaNMedian(DoubleVector)"/>
      /// <seealso cref="NaNMedian(double[])"/>
      public static double NaNMedian(IDFColumn data)
      {
         if (data.Count == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         // Sized to the full column, with values packed into the front as they are accepted. count
         // is the number filled.
         DoubleVector temp = new DoubleVector(data.Count);

         int count = 0;
         for (int i = 0; i < temp.Length; i++)
         {
            // Both missing entries and values that convert to NaN are left out.
            if (!data.IsMissing(i))
            {
               try
               {
                  double v = ConvertToDouble(data[i]);
                  if (!Double.IsNaN(v))
                  {
                     temp[count] = v;
                     count++;
                  }
               }
               catch (FormatException e)
               {
                  throw new DataConversionException(
                     Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
               }
            }
         }

         // A column with no usable values is rejected before any median is taken.
         if (count == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_NAN_COLUMN"));
         }

         DoubleVector resized = temp.Resize(count);

         return NMathFunctions.Median(temp);
      }

      /// <summary>
      /// Returns the median deviation of the data from its mean. This
      /// is the median of abs(data-mean).
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation from mean.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMean(DoubleVector data)
      {
         // An empty vector would make the mean 0/0, so it is rejected first.
         if (data.Length == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         double sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            sum += data[i];
         }

         double mean = sum / data.Length;

         // The deviations are taken from the mean but summarised by their median. Example: {1,2,9}
         // has a mean of 4, deviations {3,2,5}, and a result of 3.
         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - mean);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its mean. This
      /// is the median of abs(data-mean).
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation from mean.</returns>
      ///
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMean(double[] data)
      {
         // An empty array would make the mean 0/0, so it is rejected first.
         if (data.Length == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         double sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            sum += data[i];
         }

         double mean = sum / data.Length;

         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - mean);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its mean. This
      /// is the median of abs(data-mean).
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its mean.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMean(int[] data)
      {
         // An empty array would make the mean 0/0, so it is rejected first.
         if (data.Length == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         // The sum is kept as a double, so adding large integers cannot overflow int.
         double sum = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            sum += data[i];
         }

         double mean = sum / data.Length;

         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - mean);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its mean. This
      /// is the median of abs(data-mean).
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation from mean.</returns>
      /// 
      /// <remarks>
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMean(IDFColumn data)
      {
         // An empty column would make the mean 0/0, so it is rejected first.
         if (data.Count == 0)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_COLUMN"));
         }

         double sum = 0.0;
         double mean;
         double[] tempArray;

         // Each branch builds tempArray from the same mean, and the median of that array is the
         // result.
         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;

            for (int i = 0; i < column.Count; i++)
            {
               sum += column[i];
            }
            mean = sum / column.Count;

            tempArray = new double[column.Count];
            for (int i = 0; i < tempArray.Length; i++)
            {
               tempArray[i] = Math.Abs(column[i] - mean);
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;

            for (int i = 0; i < column.Count; i++)
            {
               sum += column[i];
            }
            mean = sum / column.Count;

            tempArray = new double[column.Count];
            for (int i = 0; i < tempArray.Length; i++)
            {
               tempArray[i] = Math.Abs(column[i] - mean);
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  sum += ConvertToDouble(data[i]);
               }
               mean = sum / data.Count;

               tempArray = new double[data.Count];
               for (int i = 0; i < tempArray.Length; i++)
               {
                  tempArray[i] = Math.Abs(ConvertToDouble(data[i]) - mean);
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"),
                  DoubleType, e);
            }
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMedian(DoubleVector data)
      {
         // Median absolute deviation from the median. Example: {1,2,9} has a median of 2,
         // deviations {1,0,7}, and a result of 1.
         double median = NMathFunctions.Median(data);

         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - median);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static double MedianDeviationFromMedian(FloatVector data)
      {
         // Kept in float throughout, with the result widened to double only on return.
         float median = NMathFunctions.Median(data);

         float[] tempArray = new float[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - median);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      public static double MedianDeviationFromMedian(double[] data)
      {
         double median = NMathFunctions.Median(data);

         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - median);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(IDFColumn)"/>
      public static float MedianDeviationFromMedian(float[] data)
      {
         // Stays in float from input to result.
         float median = NMathFunctions.Median(data);

         float[] tempArray = new float[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - median);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      public static double MedianDeviationFromMedian(int[] data)
      {
         // The integer median can be fractional, so the deviations are computed as doubles.
         double median = NMathFunctions.Median(data);

         double[] tempArray = new double[data.Length];
         for (int i = 0; i < tempArray.Length; i++)
         {
            tempArray[i] = Math.Abs(data[i] - median);
         }

         return NMathFunctions.Median(tempArray);
      }

      /// <summary>
      /// Returns the median deviation of the data from its median.
      /// </summary>
      /// <param name="data">Data values.</param>
      /// <returns>Median deviation of the data from its median.</returns>
      /// 
      /// <remarks>
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="MedianDeviationFromMean(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMean(double[])"/>
      /// <seealso cref="MedianDeviationFromMean(int[])"/>
      /// <seealso cref="MedianDeviationFromMedian(DoubleVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(FloatVector)"/>
      /// <seealso cref="MedianDeviationFromMedian(double[])"/>
      /// <seealso cref="MedianDeviationFromMedian(float[])"/>
      /// <seealso cref="MedianDeviationFromMedian(int[])"/>
      /// <seealso cref="MedianDeviationFromMean(IDFColumn)"/>
      public static double MedianDeviationFromMedian(IDFColumn data)
      {
         // Median(IDFColumn) already rejects empty and non-numeric columns, so the loops below
         // only repeat the conversion.
         double median = Median(data);

         double[] tempArray = new double[data.Count];

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            for (int i = 0; i < tempArray.Length; i++)
            {
               tempArray[i] = Math.Abs(column[i] - median);
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;
            for (int i = 0; i < tempArray.Length; i++)
            {
               tempArray[i] = Math.Abs(column[i] - median);
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < tempArray.Length; i++)
               {
                  tempArray[i] = Math.Abs(ConvertToDouble(data[i]) - median);
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"),
                  DoubleType, e);
            }
         }

         return NMathFunctions.Median(tempArray);
      }

      #endregion

      #region Minimum absolute element

      /// <summary>
      /// Returns the index of the array element with the minimum absolute value.
      /// </summary>
      /// <param name="data">Array of data values.</param>
      /// <returns>Index of the array element with the minimum absolute
      /// value.</returns>
      /// 
      /// <seealso cref="NaNMinAbsIndex(double[])"/>
      /// <seealso cref="MinAbsIndex(int[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      /// <seealso cref="MinAbsIndex(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsIndex(IDFColumn)"/>
      public static int MinAbsIndex(double[] data)
      {
         // Ties keep the first index because the comparison is strict. An empty array returns -1.
         double absMin = Double.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            double absVal = Math.Abs(data[i]);
            if (absVal < absMin)
            {
               pos = i;
               absMin = absVal;
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the array element with the minimum absolute value.
      /// </summary>
      /// <param name="data">Array of data values.</param>
      /// <returns>Index of the array element with the minimum absolute
      /// value.</returns>
      /// 
      /// <seealso cref="MinAbsIndex(double[])"/>
      /// <seealso cref="NaNMinAbsIndex(double[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      /// <seealso cref="MinAbsIndex(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsIndex(IDFColumn)"/>
      public static int MinAbsIndex(int[] data)
      {
         // Math.Abs throws an OverflowException for Int32.MinValue. Ties keep the first index, and
         // an empty array returns -1.
         int absMin = Int32.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            int absVal = Math.Abs(data[i]);
            if (absVal < absMin)
            {
               pos = i;
               absMin = absVal;
            }
         }

         return pos;
      }


      /// <summary>
      /// Returns the index of the column element with the minimum absolute value.
      /// </summary>
      /// <param name="data"><see cref="CenterSpace.NMath.Core.IDFColumn">
      /// Column</see> of data values.</param>
      /// <returns>Index of the column element with the minimum absolute
      /// value.</returns>
      /// 
      /// <remarks>
      /// <para>The column's missing value is not considered a missing value. It is
      /// included in the search for the minimum absolute value.
      /// </para>
      /// 
      /// <para>For <see cref="CenterSpace.NMath.Core.DFString"/> columns, it is
      /// assumed that the strings can be converted to numerical values. If a
      /// string cannot be converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="NaNMinAbsIndex(IDFColumn)"/>
      /// <seealso cref="MinAbsIndex(double[])"/>
      /// <seealso cref="NaNMinAbsIndex(double[])"/>
      /// <seealso cref="MinAbsIndex(int[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      public static int MinAbsIndex(IDFColumn data)
      {
         // Returns -1 for an empty column. In each branch, ties keep the earliest index.
         int pos = -1;

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            double absMin = Double.MaxValue;
            for (int i = 0; i < column.Count; i++)
            {
               double absVal = Math.Abs(column[i]);
               if (absVal < absMin)
               {
                  pos = i;
                  absMin = absVal;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;
            int absMin = Int32.MaxValue;
            for (int i = 0; i < column.Count; i++)
            {
               // Math.Abs throws an OverflowException for Int32.MinValue.
               int absVal = Math.Abs(column[i]);
               if (absVal < absMin)
               {
                  pos = i;
                  absMin = absVal;
               }
            }
         }
         else
         {
            double absMin = Double.MaxValue;
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  double absVal = Math.Abs(ConvertToDouble(data[i]));
                  if (absVal < absMin)
                  {
                     pos = i;
                     absMin = absVal;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the array element with the minimum absolute value for
      /// the non-NaN elements in <paramref name="data"/>.
      /// </summary>
      ///
      /// <param name="data">Array of non-NaN data values.</param>
      /// 
      /// <returns>Index of the array element with the minimum absolute
      /// value.</returns>
      ///
      /// <seealso cref="MinAbsIndex(double[])"/>
      /// <seealso cref="MinAbsIndex(int[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      /// <seealso cref="MinAbsIndex(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsIndex(IDFColumn)"/>
      public static int NaNMinAbsIndex(DoubleVector data)
      {
         // NaN entries are skipped, so -1 comes back when every entry is NaN or the vector is
         // empty.
         double absMin = Double.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               double absVal = Math.Abs(data[i]);
               if (absVal < absMin)
               {
                  pos = i;
                  absMin = absVal;
               }
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the array element with the minimum absolute value for
      /// the non-NaN elements in <paramref name="data"/>.
      /// </summary>
      ///
      /// <param name="data">Array of non-NaN data values.</param>
      /// 
      /// <returns>Index of the array element with the minimum absolute
      /// value.</returns>
      ///
      /// <seealso cref="NaNMinAbsIndex(DoubleVector)"/>
      /// <seealso cref="MinAbsIndex(int[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      /// <seealso cref="MinAbsIndex(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsIndex(IDFColumn)"/>
      public static int NaNMinAbsIndex(double[] data)
      {
         // NaN entries are skipped, so -1 comes back when every entry is NaN or the array is
         // empty.
         double absMin = Double.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               double absVal = Math.Abs(data[i]);
               if (absVal < absMin)
               {
                  pos = i;
                  absMin = absVal;
               }
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the column element with the minimum absolute value for
      /// the non-missing elements in <paramref name="data"/>.
      /// </summary>
      ///
      /// <param name="data"><see cref="CenterSpace.NMath.Core.IDFColumn">
      /// Column</see> of data values that may contain missing
      /// values.</param>
      /// 
      /// <returns>Index of the array element with the minimum absolute
      /// value.</returns>
      ///
      /// <remarks>
      /// <para>For <see cref="CenterSpace.NMath.Core.DFString"/> columns, it is
      /// assumed that the strings can be converted to numerical values. If a
      /// string cannot be converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      ///
      /// <seealso cref="MinAbsIndex(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsIndex(double[])"/>
      /// <seealso cref="MinAbsIndex(double[])"/>
      /// <seealso cref="MinAbsIndex(int[])"/>
      /// <seealso cref="NaNMinAbsIndex(int[])"/>
      public static int NaNMinAbsIndex(IDFColumn data)
      {
         // Entries the column flags as missing are skipped. -1 comes back when every entry is
         // missing.
         int pos = -1;

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            double absMin = Double.MaxValue;

            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  double absVal = Math.Abs(column[i]);
                  if (absVal < absMin)
                  {
                     pos = i;
                     absMin = absVal;
                  }
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;
            int absMin = Int32.MaxValue;

            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  int absVal = Math.Abs(column[i]);
                  if (absVal < absMin)
                  {
                     pos = i;
                     absMin = absVal;
                  }
               }
            }
         }
         else
         {
            double absMin = Double.MaxValue;
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (!data.IsMissing(i))
                  {
                     double absVal = Math.Abs(ConvertToDouble(data[i]));
                     if (absVal < absMin)
                     {
                        pos = i;
                        absMin = absVal;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the minimum absolute value of the elements of a
      /// given array.
      /// </summary>
      /// 
      /// <param name="data">Array.</param>
      /// 
      /// <returns>The minimum value.</returns>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      ///
      /// <seealso cref="MinAbsValue(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsValue(DoubleVector)"/>
      /// <seealso cref="NaNMinAbsValue(double[])"/>
      /// <seealso cref="NaNMinAbsValue(IDFColumn)"/>
      public static double MinAbsValue(double[] data)
      {
         // The first element seeds the minimum, so the array must not be empty.
         if (data.Length < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         double min = Math.Abs(data[0]);
         for (int i = 1; i < data.Length; i++)
         {
            double v = Math.Abs(data[i]);
            if (v < min)
            {
               min = v;
            }
         }

         return min;
      }

      /// <summary>
      /// Returns the minimum absolute value of the elements of a
      /// given array.
      /// </summary>
      /// 
      /// <param name="data">Array.</param>
      /// 
      /// <returns>The minimum value.</returns>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      ///
      /// <seealso cref="MinAbsValue(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsValue(DoubleVector)"/>
      /// <seealso cref="NaNMinAbsValue(double[])"/>
      /// <seealso cref="NaNMinAbsValue(IDFColumn)"/>
      public static double MinAbsValue(int[] data)
      {
         if (data.Length < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         // Math.Abs throws an OverflowException for Int32.MinValue.
         int min = Math.Abs(data[0]);
         for (int i = 1; i < data.Length; i++)
         {
            int v = Math.Abs(data[i]);
            if (v < min)
            {
               min = v;
            }
         }

         return min;
      }

      /// <summary>
      /// Returns the minimum absolute value of the elements of a
      /// given column.
      /// </summary>
      /// 
      /// <param name="data">Column.</param>
      /// 
      /// <returns>The minimum value.</returns>
      /// 
      /// <remarks>
      /// <para>The column's missing value is not considered a missing value.
      /// </para>
      /// 
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      /// 
      /// <seealso cref="MinAbsValue(double[])"/>
      /// <seealso cref="MinAbsValue(int[])"/>
      /// <seealso cref="NaNMinAbsValue(DoubleVector)"/>
      /// <seealso cref="NaNMinAbsValue(double[])"/>
      /// <seealso cref="NaNMinAbsValue(IDFColumn)"/>
      public static double MinAbsValue(IDFColumn data)
      {
         if (data.Count < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         double min;

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;

            min = Math.Abs(column[0]);
            for (int i = 1; i < data.Count; i++)
            {
               double v = Math.Abs(column[i]);
               if (v < min)
               {
                  min = v;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;

            // The integer minimum is found first and only widened to double at the end.
            int minInt = Math.Abs(column[0]);
            for (int i = 1; i < data.Count; i++)
            {
               int v = Math.Abs(column[i]);
               if (v < minInt)
               {
                  minInt = v;
               }
            }
            min = minInt;
         }
         else
         {
            try
            {
               min = Math.Abs(ConvertToDouble(data[0]));
               for (int i = 1; i < data.Count; i++)
               {
                  double v = Math.Abs(ConvertToDouble(data[i]));
                  if (v < min)
                  {
                     min = v;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
            }
         }

         return min;
      }

      /// <summary>
      /// Returns the minimum absolute value of the non-NaN elements of a given array.
      /// </summary>
      ///
      /// <param name="data">Array of non-NaN data values.</param>
      /// 
      /// <returns>The minimum absolute value.</returns>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      /// 
      /// <seealso cref="MinAbsValue(double[])"/>
      /// <seealso cref="MinAbsValue(int[])"/>
      /// <seealso cref="MinAbsValue(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsValue(double[])"/>
      /// <seealso cref="NaNMinAbsValue(IDFColumn)"/>
      public static double NaNMinAbsValue(DoubleVector data)
      {
         if (data.Length < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         // If the first element is NaN, the seed is NaN. The IsNaN(min) test below lets the first
         // non-NaN value replace it. The result is NaN only when every element is NaN.
         double min = Math.Abs(data[0]);

         for (int i = 1; i < data.Length; i++)
         {
            double v = Math.Abs(data[i]);
            if (!Double.IsNaN(v))
            {
               if (Double.IsNaN(min) || v < min)
               {
                  min = v;
               }
            }
         }

         return min;
      }

      /// <summary>
      /// Returns the minimum absolute value of the non-NaN elements of a given array.
      /// </summary>
      ///
      /// <param name="data">Array of non-NaN data values.</param>
      /// 
      /// <returns>The minimum absolute value.</returns>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      /// 
      /// <seealso cref="MinAbsValue(double[])"/>
      /// <seealso cref="MinAbsValue(int[])"/>
      /// <seealso cref="MinAbsValue(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsValue(DoubleVector)"/>
      /// <seealso cref="NaNMinAbsValue(IDFColumn)"/>
      public static double NaNMinAbsValue(double[] data)
      {
         if (data.Length < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         // If the first element is NaN, the seed is NaN. The IsNaN(min) test lets the first
         // non-NaN value replace it. The result is NaN only when every element is NaN.
         double min = Math.Abs(data[0]);

         for (int i = 1; i < data.Length; i++)
         {
            double v = Math.Abs(data[i]);
            if (!Double.IsNaN(v))
            {
               if (Double.IsNaN(min) || v < min)
               {
                  min = v;
               }
            }
         }

         return min;
      }

      /// <summary>
      /// Returns the minimum absolute value of the non-NaN elements of a given column.
      /// </summary>
      ///
      /// <param name="data"><see cref="CenterSpace.NMath.Core.IDFColumn">
      /// Column</see> of data values.</param>
      /// 
      /// <returns>The minmum absolute value.</returns>
      /// 
      /// <exception cref="T:CenterSpace.NMath.Core.InvalidArgumentException">
      /// Thrown if <paramref name="data"/> is zero-length.
      /// </exception>
      /// 
      /// <remarks>
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// 
      /// <seealso cref="MinAbsValue(IDFColumn)"/>
      /// <seealso cref="NaNMinAbsValue(DoubleVector)"/>
      /// <seealso cref="MinAbsValue(double[])"/>
      /// <seealso cref="MinAbsValue(int[])"/>
      /// <seealso cref="NaNMinAbsValue(double[])"/>
      public static double NaNMinAbsValue(IDFColumn data)
      {
         if (data.Count < 1)
         {
            throw new InvalidArgumentException(
               Locale.GetString("ERROR_ZERO_LENGTH_VECTOR"));
         }

         // NaN marks "nothing seen yet", so the first non-missing value always becomes min. If
         // every entry is missing, NaN is returned.
         double min = Double.NaN;

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  double v = Math.Abs(column[i]);
                  if (Double.IsNaN(min) || v < min)
                  {
                     min = v;
                  }
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;

            for (int i = 0; i < column.Count; i++)
            {
               if (!column.IsMissing(i))
               {
                  double v = Math.Abs(column[i]);
                  if (Double.IsNaN(min) || v < min)
                  {
                     min = v;
                  }
               }
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (!data.IsMissing(i))
                  {
                     double v = Math.Abs(ConvertToDouble(data[i]));
                     if (Double.IsNaN(min) || v < min)
                     {
                        min = v;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
            }
         }

         return min;
      }

      #endregion

      #region Minimum element

      /// <summary>
      /// Returns the index of the array element with the minimum value.
      /// </summary>
      /// <param name="data">Array of data values.</param>
      /// <returns>Index of the array element with the minimum value.</returns>
      /// <seealso cref="NaNMinIndex(double[])"/>
      /// <seealso cref="MinIndex(int[])"/>
      /// <seealso cref="MinIndex(IDFColumn)"/>
      public static int MinIndex(double[] data)
      {
         // A strict comparison keeps the first of equal minima. -1 comes back for an empty array.
         double min = Double.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            if (data[i] < min)
            {
               pos = i;
               min = data[i];
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the array element with the minimum value.
      /// </summary>
      /// <param name="data">Array of data values.</param>
      /// 
      /// <returns>Index of the array element with the minimum value.</returns>
      /// 
      /// <seealso cref="MinIndex(double[])"/>
      /// <seealso cref="NaNMinIndex(double[])"/>
      /// <seealso cref="MinIndex(IDFColumn)"/>
      public static int MinIndex(int[] data)
      {
         // A strict comparison keeps the first of equal minima. -1 comes back for an empty array.
         int min = Int32.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            if (data[i] < min)
            {
               pos = i;
               min = data[i];
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the column element with the minimum value.
      /// </summary>
      /// <param name="data">Vector of data values.</param>
      /// <returns>Index of the column element with the minimum
      /// value.</returns>
      /// <remarks>
      /// <para>The column's missing value is not considered a missing value. It is
      /// included in the search for the minimum value.
      /// </para>
      /// 
      /// <para>For <see cref="DFString"/> columns, it is assumed that the
      /// strings can be converted to numerical values. If a string cannot be
      /// converted to a numerical value, an exception is thrown.
      /// </para>
      /// </remarks>
      /// <seealso cref="NaNMinIndex(IDFColumn)"/>
      /// <seealso cref="MinIndex(double[])"/>
      /// <seealso cref="NaNMinIndex(double[])"/>
      /// <seealso cref="MinIndex(int[])"/>
      /// <seealso cref="NaNMinIndex(int[])"/>
      public static int MinIndex(IDFColumn data)
      {
         int pos = -1;

         if (data is DFNumericColumn)
         {
            DFNumericColumn column = (DFNumericColumn)data;
            double min = Double.MaxValue;

            for (int i = 0; i < column.Count; i++)
            {
               if (column[i] < min)
               {
                  pos = i;
                  min = column[i];
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn column = (DFIntColumn)data;
            int min = Int32.MaxValue;

            for (int i = 0; i < column.Count; i++)
            {
               if (column[i] < min)
               {
                  pos = i;
                  min = column[i];
               }
            }
         }
         else
         {
            // Each element is converted separately, so a parse failure is reported as a
            // DataConversionException.
            double min = Double.MaxValue;
            for (int i = 0; i < data.Count; i++)
            {
               double v;
               try
               {
                  v = ConvertToDouble(data[i]);
               }
               catch (FormatException e)
               {
                  throw new DataConversionException(Locale.GetString("ERROR_NONNUMERIC_COLUMN"), DoubleType, e);
               }
               if (v < min)
               {
                  pos = i;
                  min = v;
               }
            }
         }

         return pos;
      }

      /// <summary>
      /// Returns the index of the array element with the minimum value for the
      /// non-NaN elements in <paramref name="data"/>.
      /// </summary>
      ///
      /// <param name="data">Array of non-NaN data values.</param>
      /// 
      /// <returns>Index of the array element with the minimum value.</returns>
      ///
      /// <seealso cref="MinIndex(double[])"/>
      /// <seealso cref="MinIndex(int[])"/>
      /// <seealso cref="MinIndex(IDFColumn)"/>
      public static int NaNMinIndex(double[] data)
      {
         // NaN entries are skipped. -1 comes back when every entry is NaN or the array is empty.
         double min = Double.MaxValue;
         int pos = -1;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               if (data[i] < min)
               {
                  pos = i;
                  min = data[i];
               }
            }
         }

         return pos;
      }

      #endregion
   }
}
