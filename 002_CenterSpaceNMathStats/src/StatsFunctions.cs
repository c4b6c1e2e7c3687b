using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Reflection;

// NMath Core
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
   /// <summary>
   /// This class implements vectorized statistical functions.
   /// </summary>
   public partial class StatsFunctions : NMathFunctions
   {
      /// <summary>
      /// This is the target type that DataConversionException reports when double conversion fails.
      /// </summary>
      private static Type DoubleType = typeof(double);
      /// <summary>
      /// This is the target type that DataConversionException reports when int conversion fails.
      /// </summary>
      private static Type IntType = typeof(int);

      // version information for this assembly
      public static string NMATH_STATS_VERSION = Assembly.GetExecutingAssembly().GetName().Version.ToString();

      #region Private members
      private static readonly double Epsilon = 1e-12;
      private static readonly double LogTwo = Math.Log(2.0);
      private static readonly double[] LanczosCoefficients = new double[]
      {
         76.18009172947146 ,
         -86.50532032941678 ,
         24.01409824083091 ,
         -1.231739572450155 ,
         0.1208650973866179E-2 ,
         -0.5395239384953E-5 
      };

      #endregion

      #region Condition functions

      /// <summary>
      /// Counts the number of elements in a DataBlock that satisfy a function.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>THe number of elements in a DataBlock that satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in a DataBlock that are exactly equal to one.
      /// <code>
      /// DoubleVector data = new DoubleVector(new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0});
      /// int count = StatsFn.CountIf(data, (x => x == 1));
      /// </code>
      /// The count variable will have the value 2
      /// </example>
      public static int CountIf(DoubleVector data, Func<double, bool> function)
      {
         int count = 0;

         int index = 0;
         // A DoubleVector may view a shared DataBlock, so reading starts at the block's Offset and
         // moves by Stride. Example: with Offset 2 and Stride 3, the elements read are Data[2],
         // Data[5], Data[8] and so on.
         int dataStart = data.DataBlock.Offset;

         while (index < data.Length)
         {
            // The raw block array is read directly, so only Length elements are visited. Data
            // outside the view is never touched.
            bool value = function(data.DataBlock.Data[dataStart]);
            if (value)
            {
               count++;
            }

            // The step is Stride, not one, so a strided view never counts elements that lie
            // between its own.
            dataStart += data.Stride;
            index += 1;
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in a array that satisfy a function.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in a double array that satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in a double array that are exactly equal to one.
      /// <code>
      /// double[] data = new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int count = StatsFn.CountIf(data, (x => x == 1));
      /// </code>
      /// The count variable will have the value 2.
      /// </example>
      public static int CountIf(double[] data, Func<double, bool> function)
      {
         int count = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               count++;
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in a array that satisfy a function.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an integer array that satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in an integer array that are exactly equal to one.
      /// <code>
      /// int[] data = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int count = StatsFn.CountIf(data, (x => x == 1));
      /// </code>
      /// The count variable will have the value 2.
      /// </example>
      public static int CountIf(int[] data, Func<int, bool> function)
      {
         int count = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               count++;
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in a array that satisfy a function.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an integer array that satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in an integer array that satisfy the inlinme lambda function.
      /// <code>
      /// int[] data = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int count = StatsFn.CountIf(data, (x => x &gt; 2));
      /// </code>
      /// The count variable will have the value 3.
      /// </example>
      public static int CountIf(int[] data, Func<double, bool> function)
      {
         int count = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               count++;
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that satisfy 
      /// the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to double values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are exactly equal to one.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.CountIf(Column2, (x => x == 1));
      /// </code>
      /// </example>
      public static int CountIf(IDFColumn data, Func<double, bool> function)
      {
         int count = 0;

         // Typed columns are read directly by the indexer. Only other column types go through
         // ConvertToDouble and can raise the conversion error.
         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  count++;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               // Int values are widened to double so the double predicate applies. Every int fits
               // exactly in a double.
               if (function((double)col[i]))
               {
                  count++;
               }
            }
         }
         else
         {
            // A FormatException on any element aborts the whole count. No partial count is
            // returned.
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (function(ConvertToDouble(data[i])))
                  {
                     count++;
                  }
               }
            }
            catch (FormatException e)
            {
               // The FormatException is wrapped as the inner exception, and the target type
               // reported is double.
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that satisfy 
      /// the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to int values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are exactly equal to one.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.CountIf(Column2, (x => x == 1));
      /// </code>
      /// </example>
      public static int CountIf(IDFColumn data, Func<int, bool> function)
      {
         int count = 0;

         // Only int columns skip conversion here. A numeric column goes through ConvertToInt like
         // any other type.
         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  count++;
               }
            }
         }
         else
         {
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (function(ConvertToInt(data[i])))
                  {
                     count++;
                  }
               }
            }
            catch (FormatException e)
            {
               // The wrapper reports int as the target type, which matches the predicate's
               // argument type.
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that satisfy 
      /// the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are equal to the string "Group One".
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.CountIf(Column2, (x => x == "Group One"));
      /// </code>
      /// </example>
      public static int CountIf(IDFColumn data, Func<string, bool> function)
      {
         int count = 0;

         for (int i = 0; i < data.Count; i++)
         {
            // Each element is compared through its string form, so numeric columns can also be
            // matched by text.
            if (function(data.ToString(i)))
            {
               count++;
            }
         }

         return count;
      }


      /// <summary>
      /// Counts the number of elements in a DataBlock that do not represent not-a-number (NaN) values 
      /// and satisfy a function.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>THe number of elements in a DataBlock that do not represent NaN values and satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in a DataBlock that are not NaN values and are exactly equal to one.
      /// <code>
      /// DoubleVector data = new DoubleVector(new double[] { 0, 1, 2, 0, Double.NaN, 4, 5, 1, 0});
      /// int count = StatsFn.NaNCountIf(data, (x => x == 1));
      /// </code>
      /// The count variable will have the value 2
      /// </example>
      public static int NaNCountIf(DoubleVector data, Func<double, bool> function)
      {
         int count = 0;

         int index = 0;
         // Reads follow the same Offset and Stride rule as CountIf, so only the vector's own
         // elements are tested.
         int dataStart = data.DataBlock.Offset;

         while (index < data.Length)
         {
            double val = data.DataBlock.Data[dataStart];

            // NaN elements are skipped before the predicate runs, so the predicate never sees NaN.
            // Example: (1, NaN, 1) with x == 1 counts 2.
            if (!Double.IsNaN(val))
            {
               bool value = function(val);
               if (value)
               {
                  count++;
               }
            }

            dataStart += data.Stride;
            index += 1;
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an array that do not represent not-a-number (NaN) values 
      /// and satisfy a function.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in a double array that do not represent NaN values and satisfy the 
      /// function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in a double array that are not NaN values and 
      /// are exactly equal to one.
      /// <code>
      /// double[] data = new double[] { 0, 1, 2, 0, Double.NaN, 4, 5, 1, 0};
      /// int count = StatsFn.NaNCountIf(data, (x => x == 1));
      /// </code>
      /// The count variable will have the value 2.
      /// </example>
      public static int NaNCountIf(double[] data, Func<double, bool> function)
      {
         int count = 0;
         for (int i = 0; i < data.Length; i++)
         {
            // The && test stops at a NaN, so the function is only called for numeric values.
            if (!Double.IsNaN(data[i]) && function(data[i]))
            {
               count++;
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// do not represent not-a-number (NaN) values and satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that do not represent 
      /// NaN values and satisfy the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to double values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are not NaN values and are exactly equal to one.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.NaNCountIf(Column2, (x => x == 1));
      /// </code>
      /// </example>
      public static int NaNCountIf(IDFColumn data, Func<double, bool> function)
      {
         int count = 0;
         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               // Numeric columns decide what is missing through their own IsMissing, and missing
               // rows are never passed to the predicate.
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     count++;
                  }
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               // Missing rows in an int column are skipped before the value is read for the
               // predicate.
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     count++;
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
                  // The IsMissing check comes before conversion, so missing entries that would not
                  // convert never raise a FormatException.
                  if (!data.IsMissing(i))
                  {
                     if (function(ConvertToDouble(data[i])))
                     {
                        count++;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// do not represent not-a-number (NaN) values and satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that do not represent 
      /// NaN values and satisfy the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to int values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are not NaN values and are exactly equal to one.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.NaNCountIf(Column2, (x => x == 1));
      /// </code>
      /// </example>
      public static int NaNCountIf(IDFColumn data, Func<int, bool> function)
      {
         int count = 0;
         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     count++;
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
                  // Missing entries are skipped before ConvertToInt, so only present values must
                  // convert.
                  if (!data.IsMissing(i))
                  {
                     if (function(ConvertToInt(data[i])))
                     {
                        count++;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return count;
      }

      /// <summary>
      /// Counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that 
      /// do not represent not-a-number (NaN) values and satisfy a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that do not represent 
      /// NaN values and satisfy the function "function".</returns>
      /// <example>
      /// The following example counts the number of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> called
      /// "Column2" that are not NaN values and are equal to the string "Group One".
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int count = StatsFn.NaNCountIf(Column2, (x => x == "Group One"));
      /// </code>
      /// </example>
      public static int NaNCountIf(IDFColumn data, Func<string, bool> function)
      {
         int count = 0;

         for (int i = 0; i < data.Count; i++)
         {
            // Missing rows are left out even though every row has a string form.
            if (!data.IsMissing(i))
            {
               if (function(data.ToString(i)))
               {
                  count++;
               }
            }
         }

         return count;
      }

      #endregion

      #region Condition evaluation

      /// <summary>
      /// Evaluates a function on each element of a DataBlock.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      public static bool[] If(DoubleVector data, Func<double, bool> function)
      {
         // The result has one entry per element, in order. An empty vector gives an empty array.
         bool[] t = new bool[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            t[i] = function(data[i]);
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an integer array.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      public static bool[] If(int[] data, Func<int, bool> function)
      {
         bool[] t = new bool[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            t[i] = function(data[i]);
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an integer array, converted to a double value.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      public static bool[] If(int[] data, Func<double, bool> function)
      {
         bool[] t = new bool[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            t[i] = function(data[i]);
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of a double array.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      public static bool[] If(double[] data, Func<double, bool> function)
      {
         bool[] t = new bool[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            t[i] = function(data[i]);
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not convert to double values.
      /// </remarks>
      public static bool[] If(IDFColumn data, Func<double, bool> function)
      {
         // The output length is the column's Count, and each index matches the column row.
         bool[] t = new bool[data.Count];

         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               t[i] = function(col[i]);
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               t[i] = function((double)col[i]);
            }
         }
         else
         {
            // Conversion failures abort the call. Entries already computed are discarded.
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  t[i] = function(ConvertToDouble(data[i]));
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not convert to int values.
      /// </remarks>
      public static bool[] If(IDFColumn data, Func<int, bool> function)
      {
         bool[] t = new bool[data.Count];

         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               t[i] = function(col[i]);
            }
         }
         else
         {
            // Non-int columns are converted per element. The first failure raises a
            // DataConversionException that reports int.
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  t[i] = function(ConvertToInt(data[i]));
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on the string value of each element of an 
      /// <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each element.</returns>
      public static bool[] If(IDFColumn data, Func<string, bool> function)
      {
         bool[] t = new bool[data.Count];

         for (int i = 0; i < data.Count; i++)
         {
            // The predicate receives each row's string form, including rows that are missing.
            t[i] = function(data.ToString(i));
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of a DataBlock that does not represent a not-a-number (NaN) value.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each non-NaN element.</returns>
      public static bool[] NaNIf(DoubleVector data, Func<double, bool> function)
      {
         // The result holds only non-NaN elements, packed to the front. Its length comes from
         // NaNCount, and index advances once per non-NaN element. The two must agree, or a write
         // runs past the end or trailing entries stay false. Example: (1, NaN, 3) gives two
         // results, for 1 and 3.
         bool[] t = new bool[NaNCount(data)];
         int index = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               t[index] = function(data[i]);
               index++;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of a double array that does not represent a not-a-number (NaN) value.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each non-NaN element.</returns>
      public static bool[] NaNIf(double[] data, Func<double, bool> function)
      {
         // Positions in the result do not line up with positions in data once a NaN has been
         // skipped. Entry k refers to the k-th non-NaN element.
         bool[] t = new bool[NaNCount(data)];
         int index = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               t[index] = function(data[i]);
               index++;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// that is not missing.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each non-missing element.</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not convert to double values.
      /// </remarks>
      public static bool[] NaNIf(IDFColumn data, Func<double, bool> function)
      {
         // The result length comes from NaNCount on the column, while the loops below skip by
         // IsMissing. Both must count the same elements for every write to stay in range.
         bool[] t = new bool[NaNCount(data)];
         int index = 0;

         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  t[index] = function(col[i]);
                  index++;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  t[index] = function((double)col[i]);
                  index++;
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
                     t[index] = function(ConvertToDouble(data[i]));
                     index++;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// that is not missing.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each non-missing element.</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not convert to int values.
      /// </remarks>
      public static bool[] NaNIf(IDFColumn data, Func<int, bool> function)
      {
         // The array is sized before any conversion. If a value fails to convert, the exception
         // escapes before the array is returned.
         bool[] t = new bool[NaNCount(data)];
         int index = 0;

         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  t[index] = function(col[i]);
                  index++;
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
                     t[index] = function(ConvertToInt(data[i]));
                     index++;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on the string value of each element of an 
      /// <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that is not missing.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>An array holding the result of the function "function" for each non-missing element.</returns>
      public static bool[] NaNIf(IDFColumn data, Func<string, bool> function)
      {
         // Missing elements are skipped before ToString is called, so the predicate never sees
         // their string form. The result is packed with no gaps.
         bool[] t = new bool[NaNCount(data)];
         int index = 0;

         for (int i = 0; i < data.Count; i++)
         {
            if (!data.IsMissing(i))
            {
               t[index] = function(data.ToString(i));
               index++;
            }
         }

         return t;
      }

      #endregion

      #region Conditional replacement

      /// <summary>
      /// Evaluates a function on each element of the 
      /// <see cref="CenterSpace.NMath.Core.DoubleVector">DoubleVector</see> <paramref name="data">data</paramref> and 
      /// replaces the element with "ifTrue" if "function" evaluates to <see langword="true" />. 
      /// </summary>
      /// <param name="data">A <see cref="CenterSpace.NMath.Core.DoubleVector">DoubleVector</see> to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces data that are less than zero with zeros.
      /// <code>
      /// // x has the value (-2.1 2.0 47.3 6.1 -5.0);
      /// DoubleVector x = new DoubleVector(new double[] {-2.1, 2.0, 47.3, 6.1 , -5.0});
      /// 
      /// // y has the value (0.0 2.0 47.3 6.1 0.0);
      /// DoubleVector y = StatsFn.If(x, val => val &lt; 0, 0);
      /// </code>
      /// </example>
      public static DoubleVector If(DoubleVector data, Func<double, bool> function, double ifTrue)
      {
         // Working on a clone leaves the caller's vector unchanged.
         DoubleVector t = (DoubleVector)data.Clone();

         int index = 0;

         while (index < data.Length)
         {
            if (function(data[index]))
            {
               t[index] = ifTrue;
            }
            else
            {
               // Copying the value back into the clone puts the original element at this position.
               t[index] = data[index];
            }

            index += 1;
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />. 
      /// </summary>
      /// <param name="data">Double array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an array element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces and element with zero when the element is less than zero.
      /// <code>
      /// // x has the value (-2.1 2.0 47.3 6.1 -5.0);
      /// double[] x = new double[] {-2.1, 2.0, 47.3, 6.1 , -5.0};
      /// 
      /// // y has the value (0.0 2.0 47.3 6.1 0.0);
      /// double[] y = StatsFn.If(x, val => val &lt; 0, 0);
      /// </code>
      /// </example>
      public static double[] If(double[] data, Func<double, bool> function, double ifTrue)
      {
         // A new array is returned and the input array is never written.
         double[] t = new double[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = data[i];
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />. 
      /// </summary>
      /// <param name="data">Integer array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Integer value to replace an array element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Integer values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces each instance of the number six in the array with the number seven.
      /// <code>
      /// // x has the value (0 2 47 6 0);
      /// int[] x = new int[] {0, 2, 47, 6, 0};
      /// 
      /// // y has the value (0 2 47 7 0);
      /// int[] y = StatsFn.If(x, val => val == 6, 7);
      /// </code>
      /// </example>
      public static int[] If(int[] data, Func<int, bool> function, int ifTrue)
      {
         // The output has the same length and order as the input, with only matching elements
         // changed.
         int[] t = new int[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = data[i];
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />. 
      /// </summary>
      /// <param name="data">Integer array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an array element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces each negative value in the array with the double value -1.0.
      /// <code>
      /// // x has the value (0, 2, 42, -8, 0)
      /// int[] x = new int[] {0, 2, 42, -8, 0};
      /// 
      /// // y has the value (0.0 2.0 42.0 -1.0 0.0);
      /// double[] y = StatsFn.If(x, val => val &lt; 0, -1.0);
      /// </code>
      /// </example>
      public static double[] If(int[] data, Func<double, bool> function, double ifTrue)
      {
         // Int inputs are widened to double both for the predicate and for the values kept in the
         // result.
         double[] t = new double[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = data[i];
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// <paramref name="data">data</paramref> and replaces the element with "ifTrue" if "function" evaluates to 
      /// <see langword="true" />. 
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces each missing value in IDFColumn "Column2" with zero.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn y = StatsFn.If(Column2, val => double.IsNaN(val), 0.0);
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<double, bool> function, double ifTrue)
      {
         DFNumericColumn t;

         if (data is DFNumericColumn)
         {
            // The clone keeps the column's name and its other values. Only elements where the
            // predicate is true are overwritten. Missing values reach the predicate as whatever
            // the indexer returns, so a NaN test can pick them out.
            t = (DFNumericColumn)data.Clone();
            for (int i = 0; i < t.Count; i++)
            {
               if (function(t[i]))
               {
                  t[i] = ifTrue;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            // An int column cannot hold the double replacement value, so a new numeric column with
            // the same name is filled element by element. Each int is widened to double before the
            // predicate sees it.
            t = new DFNumericColumn(col.Name);
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  t.Add(ifTrue);
               }
               else
               {
                  t.Add(col[i]);
               }
            }
         }
         else
         {
            // Any other column type is rebuilt as a numeric column. The converted value is kept so
            // the predicate and the stored result use the same double. Conversion is done once per
            // element.
            t = new DFNumericColumn(data.Name);
            try
            {
               double val;
               for (int i = 0; i < data.Count; i++)
               {
                  // A FormatException from conversion stops the loop and leaves the partly filled
                  // column unused. The caller gets a DataConversionException that wraps the
                  // original exception.
                  val = ConvertToDouble(data[i]);
                  if (function(val))
                  {
                     t.Add(ifTrue);
                  }
                  else
                  {
                     t.Add(val);
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// <paramref name="data">data</paramref> and replaces the element with "ifTrue" if "function" evaluates to 
      /// <see langword="true" />. 
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Integer value to replace an element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>Integer values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces each instance the value seven in the IDFColumn "Column2" with the value 0.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn y = StatsFn.If(Column2, val => val == 7, 0);
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<int, bool> function, int ifTrue)
      {
         DFIntColumn t;

         if (data is DFIntColumn)
         {
            // The clone keeps the int column's values. Only elements where the predicate is true
            // are replaced with ifTrue.
            t = (DFIntColumn)data.Clone();
            for (int i = 0; i < t.Count; i++)
            {
               if (function(t[i]))
               {
                  t[i] = ifTrue;
               }
            }
         }
         else
         {
            // Non-int columns are rebuilt as an int column under the same name. Values that do not
            // convert make the call fail as a whole, with no partial result returned.
            t = new DFIntColumn(data.Name);
            try
            {
               int val;
               for (int i = 0; i < data.Count; i++)
               {
                  val = ConvertToInt(data[i]);
                  if (function(val))
                  {
                     t.Add(ifTrue);
                  }
                  else
                  {
                     t.Add(val);
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on the string value of each element in the 
      /// <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> and replaces the element with the 
      /// string "ifTrue" if "function" evaluates to <see langword="true" />.
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">String value to replace an element with when "function" evaluates to <see langword="true" />.</param>
      /// <returns>String values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces each element in IDFColumn "Column2" that contains the string "One" with the 
      /// string "Group 1".
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn hits = StatsFn.If(Column2, s => s.Contains("One"), "Group 1");
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<string, bool> function, string ifTrue)
      {
         // The string column is built from the source column, so the source is never modified.
         // Each element's string form is what the predicate tests.
         DFStringColumn t = new DFStringColumn(data.Name, data);

         for (int i = 0; i < t.Count; i++)
         {
            if (function(t.ToString(i)))
            {
               t[i] = ifTrue;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <see cref="CenterSpace.NMath.Core.DoubleVector">DoubleVector</see>
      /// <paramref name="data">data</paramref> and replaces the element with "ifTrue" if "function" evaluates to 
      /// <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">A <see cref="CenterSpace.NMath.Core.DoubleVector">DoubleVector</see> to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Double value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces data that are less than zero with one and all other data with zero.
      /// <code>
      /// // x has the value (-2.1 2.0 47.3 6.1 -5.0);
      /// DoubleVector x = new DoubleVector(new double[] {-2.1, 2.0, 47.3, 6.1 , -5.0});
      /// 
      /// // y has the value (1.0 0.0 0.0 0.0 1.0);
      /// DoubleVector y = StatsFn.If(x, val => val &lt; 0, 1, 0);
      /// </code>
      /// </example>
      public static DoubleVector If(DoubleVector data, Func<double, bool> function, double ifTrue, double ifFalse)
      {
         // The clone only supplies a vector of the right length, because every element is
         // overwritten with ifTrue or ifFalse.
         DoubleVector t = (DoubleVector)data.Clone();

         int index = 0;

         while (index < data.Length)
         {
            if (function(data[index]))
            {
               t[index] = ifTrue;
            }
            else
            {
               t[index] = ifFalse;
            }

            index += 1;
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">Double array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Double value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces data that are less than zero with one and all other data with zero.
      /// <code>
      /// // x has the value (-2.1 2.0 47.3 6.1 -5.0);
      /// double[] x = new double[] {-2.1, 2.0, 47.3, 6.1 , -5.0};
      /// 
      /// // y has the value (1.0 0.0 0.0 0.0 1.0);
      /// double[] y = StatsFn.If(x, val => val &lt; 0, 1, 0);
      /// </code>
      /// </example>
      public static double[] If(double[] data, Func<double, bool> function, double ifTrue, double ifFalse)
      {
         // The result holds only ifTrue and ifFalse, so no input value is carried into it.
         double[] t = new double[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = ifFalse;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">Integer array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Double value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces data that are less than zero with one and all other data with zero.
      /// <code>
      /// // x has the value (-2 2 47 6 -5);
      /// int[] x = new int[] {-2, 2, 47, 6 , -5};
      /// 
      /// // y has the value (1.0 0.0 0.0 0.0 1.0);
      /// double[] y = StatsFn.If(x, val => val &lt; 0, 1.0, 0.0);
      /// </code>
      /// </example>
      public static double[] If(int[] data, Func<double, bool> function, double ifTrue, double ifFalse)
      {
         double[] t = new double[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = ifFalse;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <paramref name="data">data</paramref> and replaces the element with "ifTrue" if 
      /// "function" evaluates to <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">Integer array to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Integer value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Integer value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Integer values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces data that are less than zero with one and all other data with zero.
      /// <code>
      /// // x has the value (-2 2 47 6 -5);
      /// int[] x = new int[] {-2, 2, 47, 6 , -5};
      /// 
      /// // y has the value (1 0 0 0 1);
      /// int[] y = StatsFn.If(x, val => val &lt; 0, 1, 0);
      /// </code>
      /// </example>
      public static int[] If(int[] data, Func<int, bool> function, int ifTrue, int ifFalse)
      {
         int[] t = new int[data.Length];

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = ifFalse;
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// <paramref name="data">data</paramref> and replaces the element with "ifTrue" if "function" evaluates to 
      /// <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Double value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Double value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Double values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces missing values in IDFColumn "Column2" with -1.0 and non-missing values with 
      /// 1.0.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn y = StatsFn.If(Column2, val => double.IsNaN(val), -1.0, 1.0);
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<double, bool> function, double ifTrue, double ifFalse)
      {
         DFNumericColumn t;

         if (data is DFNumericColumn)
         {
            // Every element is overwritten, with ifTrue or ifFalse. The clone therefore keeps only
            // the column's name and length, not its values.
            t = (DFNumericColumn)data.Clone();
            for (int i = 0; i < data.Count; i++)
            {
               if (function(t[i]))
               {
                  t[i] = ifTrue;
               }
               else
               {
                  t[i] = ifFalse;
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            // An int source becomes a numeric column, because ifTrue and ifFalse are doubles. The
            // output has one entry per input element, in the same order.
            t = new DFNumericColumn(data.Name);
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  t.Add(ifTrue);
               }
               else
               {
                  t.Add(ifFalse);
               }
            }
         }
         else
         {
            // Any other column type is converted element by element. The first value that fails
            // conversion aborts the call with a DataConversionException.
            t = new DFNumericColumn(data.Name);
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (function(ConvertToDouble(data[i])))
                  {
                     t.Add(ifTrue);
                  }
                  else
                  {
                     t.Add(ifFalse);
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on each element of the <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see>
      /// <paramref name="data">data</paramref> and replaces the element with "ifTrue" if "function" evaluates to 
      /// <see langword="true" />, otherwise replaces the element with "ifFalse". 
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">Integer value to replace an element when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">Integer value to replace an element when "function" evaluates to <see langword="false" />.</param>
      /// <returns>Integer values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces negative values in IDFColumn "Column2" with 1 and all other values 
      /// with 0.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn y = StatsFn.If(Column2, val => val &lt; 0, 1, 0);
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<int, bool> function, int ifTrue, int ifFalse)
      {
         DFIntColumn t;

         if (data is DFIntColumn)
         {
            // Every element of the cloned int column is replaced, so none of the original values
            // survive in the result.
            t = (DFIntColumn)data.Clone();
            for (int i = 0; i < data.Count; i++)
            {
               if (function(t[i]))
               {
                  t[i] = ifTrue;
               }
               else
               {
                  t[i] = ifFalse;
               }
            }
         }
         else
         {
            // A non-int source is converted to int only to evaluate the predicate. The stored
            // values are always ifTrue or ifFalse.
            t = new DFIntColumn(data.Name);
            try
            {
               for (int i = 0; i < data.Count; i++)
               {
                  if (function(ConvertToInt(data[i])))
                  {
                     t.Add(ifTrue);
                  }
                  else
                  {
                     t.Add(ifFalse);
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return t;
      }

      /// <summary>
      /// Evaluates a function on the string value of each element in the 
      /// <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> and replaces the element with the 
      /// string "ifTrue" if "function" evaluates to <see langword="true" />, 
      /// otherwise it is replaced with "ifFalse".
      /// </summary>
      /// <param name="data">IDFColumn to evaluate.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="ifTrue">String value to replace an element with when "function" evaluates to <see langword="true" />.</param>
      /// <param name="ifFalse">String value to replace an element with when "function" evaluates to <see langword="false" />.</param>
      /// <returns>String values resulting from element replacements.</returns>
      /// <example>
      /// The following example replaces any element of the IDFColumn "Column2" that contains the string "One" with "Group 1",
      /// and empty string replaces any other element.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// IDFColumn hits = StatsFn.If(Column2, s => s.Contains("One"), "Group 1", "");
      /// </code>
      /// </example>
      public static IDFColumn If(IDFColumn data, Func<string, bool> function, string ifTrue, string ifFalse)
      {
         // The string copy is made before the loop, so the predicate reads the original text at
         // each index before that index is overwritten.
         DFStringColumn t = new DFStringColumn(data.Name, data);

         for (int i = 0; i < data.Count; i++)
         {
            if (function(t.ToString(i)))
            {
               t[i] = ifTrue;
            }
            else
            {
               t[i] = ifFalse;
            }
         }

         return t;
      }
      #endregion

      #region SumIf functions

      /// <summary>
      /// Sums elements of a DataBlock if they satisfy a function.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in a <see cref="CenterSpace.NMath.Core.DoubleVector">DoubleVector</see> that satisfy 
      /// the function "function".</returns>
      /// <example>
      /// The following example sums the elements of a DataBlock that are greater than zero.
      /// <code>
      /// DoubleVector data = new DoubleVector(new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0});
      /// double sum = StatsFn.SumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 16
      /// </example>
      public static double SumIf(DoubleVector data, Func<double, bool> function)
      {
         double sum = 0.0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               // Elements where the predicate is false add nothing. If nothing matches, the result
               // is 0.0. A NaN that passes the predicate makes the sum NaN.
               sum += data[i];
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the double values in an array if they satisfy a function.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in a double array that satisfy the function "function".</returns>
      /// <example>
      /// The following example sums the values of a double array that are greater than zero.
      /// <code>
      /// double[] data = new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// double sum = StatsFn.SumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 16.0.
      /// </example>
      public static double SumIf(double[] data, Func<double, bool> function)
      {
         double sum = 0.0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sum += data[i];
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the integer values in an array if they satisfy a function.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an integer array that satisfy the function "function".</returns>
      /// <example>
      /// The following example sums the values of an integer array that are greater than zero.
      /// <code>
      /// int[] data = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int sum = StatsFn.SumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 16.
      /// </example>
      public static int SumIf(int[] data, Func<double, bool> function)
      {
         // Int elements are widened to double for the predicate, and the total is kept as an int.
         int sum = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sum += data[i];
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the integer values in an array if they satisfy a function.
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an integer array that satisfy the function "function".</returns>
      /// <example>
      /// The following example sums the values of an integer array impose on elements that are greater than zero.
      /// <code>
      /// int[] data = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int sum = StatsFn.SumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 16.
      /// </example>
      public static int SumIf(int[] data, Func<int, bool> function)
      {
         int sum = 0;

         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sum += data[i];
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> if they satsify a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that satisfy 
      /// the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to double values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> 
      /// called "Column2" impose on elements that are greater than zero.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// double sum = StatsFn.SumIf(Column2, (x => x > 0));
      /// </code>
      /// </example>
      public static double SumIf(IDFColumn data, Func<double, bool> function)
      {
         double sum = 0.0;

         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  // The same indexed value is read again for the sum, so the value tested and the
                  // value summed always agree.
                  sum += col[i];
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  // Int values are added into the double total after widening.
                  sum += col[i];
               }
            }
         }
         else
         {
            try
            {
               double val;
               for (int i = 0; i < data.Count; i++)
               {
                  // The value is converted once and reused for both the test and the sum.
                  val = ConvertToDouble(data[i]);
                  if (function(val))
                  {
                     sum += val;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> if they satsify a function.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that satisfy 
      /// the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to int values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> 
      /// called "Column2" impose on elements that are equal to seven.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int sum = StatsFn.SumIf(Column2, (x => x == 7));
      /// </code>
      /// </example>
      public static int SumIf(IDFColumn data, Func<int, bool> function)
      {
         int sum = 0;

         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (function(col[i]))
               {
                  sum += col[i];
               }
            }
         }
         else
         {
            try
            {
               int val;
               for (int i = 0; i < data.Count; i++)
               {
                  // Conversion happens before the predicate, so a value that does not convert
                  // aborts the sum even if it would have been rejected.
                  val = ConvertToInt(data[i]);
                  if (function(val))
                  {
                     sum += val;
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the double values in a DataBlock if they satisfy a function and do not represent not-a-number 
      /// (NaN) values.
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in a double array that do not represent NaN values and satisfy the function "function".</returns>
      /// <example>
      /// The following example sums the values of a DataBlock that are greater than zero and are not NaN missing values.
      /// <code>
      /// DoubleVector data = new DoubleVector(new double[] { 0, 1, 2, 0, 3, Double.NaN, 5, 1, 0});
      /// double sum = StatsFn.NaNSumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 12.
      /// </example>
      public static double NaNSumIf(DoubleVector data, Func<double, bool> function)
      {
         double sum = 0.0;

         for (int i = 0; i < data.Length; i++)
         {
            // NaN values are excluded before the predicate, so NaN can never reach the sum.
            // Example: (3, NaN, 5) with x > 0 gives 8.
            if (!Double.IsNaN(data[i]))
            {
               if (function(data[i]))
               {
                  sum += data[i];
               }
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the double values in an array if they satisfy a function and do not represent not-a-number 
      /// (NaN) values.
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in a double array that do not represent NaN values and satisfy the function "function".</returns>
      /// <example>
      /// The following example sums the values of a double array that are greater than zero and are not NaN missing values.
      /// <code>
      /// double[] data = new double[] { 0, 1, 2, 0, 3, Double.NaN, 5, 1, 0};
      /// double sum = StatsFn.NaNSumIf(data, (x => x > 0));
      /// </code>
      /// The sum variable will have the value 12.0.
      /// </example>
      public static double NaNSumIf(double[] data, Func<double, bool> function)
      {
         double sum = 0.0;

         for (int i = 0; i < data.Length; i++)
         {
            if (!Double.IsNaN(data[i]))
            {
               if (function(data[i]))
               {
                  sum += data[i];
               }
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> if they satsify a function
      /// and do not represent not-a-number (NaN) values.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that do not represent NaN 
      /// values and satisfy the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to double values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to double values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> 
      /// called "Column2" impose on elements that are greater than zero and are not NaN missing values.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// double sum = StatsFn.NaNSumIf(Column2, (x => x > 0));
      /// </code>
      /// </example>
      public static double NaNSumIf(IDFColumn data, Func<double, bool> function)
      {
         double sum = 0.0;

         if (data is DFNumericColumn)
         {
            DFNumericColumn col = (DFNumericColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               // Rows marked missing are skipped, so the sum covers only present values that pass
               // the predicate.
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     sum += col[i];
                  }
               }
            }
         }
         else if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     sum += col[i];
                  }
               }
            }
         }
         else
         {
            try
            {
               double val;
               for (int i = 0; i < data.Count; i++)
               {
                  // The missing check comes before conversion, so missing entries never cause a
                  // conversion error.
                  if (!data.IsMissing(i))
                  {
                     val = ConvertToDouble(data[i]);
                     if (function(val))
                     {
                        sum += val;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", DoubleType, e);
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> if they satsify a function
      /// and do not represent not-a-number (NaN) values.
      /// </summary>
      /// <param name="data">IDFColumn.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <returns>The sum of elements in an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> that do not 
      /// represent NaN values and satisfy the function "function".</returns>
      /// <remarks>
      /// IDFColumn objects are converted to int values prior to executing the function. An
      /// exception is thrown if any values in the IDFColumn do not
      /// convert to int values. Non-numeric values that represent NaN or other missing data can be skipped using 
      /// the <see cref="CenterSpace.NMath.Stats.DFExtensionFunctions.IsMissing">IsMissing</see> method and the
      /// overload of this function that takes a DoubleVector.
      /// </remarks>
      /// <example>
      /// The following example sums the values of an <see cref="CenterSpace.NMath.Stats.IDFColumn">IDFColumn</see> 
      /// called "Column2" impose on elements that are equal to seven and are not NaN missing values.
      /// <code>
      /// IDFColumn Column2 = SimpleData["Column2"];
      /// int sum = StatsFn.NaNSumIf(Column2, (x => x == 7));
      /// </code>
      /// </example>
      public static int NaNSumIf(IDFColumn data, Func<int, bool> function)
      {
         int sum = 0;

         if (data is DFIntColumn)
         {
            DFIntColumn col = (DFIntColumn)data;
            for (int i = 0; i < col.Count; i++)
            {
               if (!col.IsMissing(i))
               {
                  if (function(col[i]))
                  {
                     sum += col[i];
                  }
               }
            }
         }
         else
         {
            try
            {
               int val;
               for (int i = 0; i < data.Count; i++)
               {
                  // Missing rows are skipped before ConvertToInt is called.
                  if (!data.IsMissing(i))
                  {
                     val = ConvertToInt(data[i]);
                     if (function(val))
                     {
                        sum += val;
                     }
                  }
               }
            }
            catch (FormatException e)
            {
               throw new DataConversionException("Non numeric data encountered in " +
                     "DFColumn. Non numeric values that represent NaN or other missing data " +
                     "can be skipped using the IsMissing method and the overload of this " +
                     "function that takes a DoubleVector.", IntType, e);
            }
         }

         return sum;
      }

      /// <summary>
      /// Sums the double values in a DataBlock if the function "function" evaluates to <see langword="true" />
      /// for the corresponding element value in the DataBlock "data".
      /// </summary>
      /// <param name="data">DataBlock.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="sum">Double array of elements to sum.</param>
      /// <returns>Double sum of elements.</returns>
      /// <example>
      /// The following example sums elements of vector y where the corresponding element in x is greater than zero.
      /// <code>
      /// DoubleVector x = new DoubleVector(new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0});
      /// DoubleVector y = new DoubleVector(new double[] { 0, 2, 4, 6, 8, 10, 12, 14, 16});
      /// double sum = StatsFn.SumIf(x, (val => val &gt; 0), y);
      /// </code>
      /// The sum variable will have the value 50.
      /// </example>
      public static double SumIf(DoubleVector data, Func<double, bool> function, DoubleVector sum)
      {
         // The lengths must match because element i of sum is added when the predicate holds for
         // element i of data. Example: x = (0, 1, 2) and y = (5, 6, 7) with x > 0 gives 6 + 7 =
         // 13.
         if (data.Length != sum.Length)
         {
            throw new MismatchedSizeException("DoubleVector data predicate and DoubleVector" +
                  "data to sum must have the same number of elements.");
         }

         // The total starts at zero, so if no predicate holds the result is 0.0.
         double sumIF = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sumIF += sum[i];
            }
         }

         return sumIF;
      }

      /// <summary>
      /// Sums the double values in an array if the function "function" evaluates to <see langword="true" />
      /// for the corresponding element value in the array "data".
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="sum">Double array of elements to sum.</param>
      /// <returns>Double sum of elements.</returns>
      /// <example>
      /// The following example sums elements of array y where the corresponding element in x is greater than zero.
      /// <code>
      /// double[] x = new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// double[] y = new double[] { 0, 2, 4, 6, 8, 10, 12, 14, 16};
      /// double sum = StatsFn.SumIf(x, (val => val &gt; 0), y);
      /// </code>
      /// The sum variable then has the value 50.
      /// </example>
      public static double SumIf(double[] data, Func<double, bool> function, double[] sum)
      {
         // The arrays are paired by index, so unequal lengths are rejected before any element is
         // read.
         if (data.Length != sum.Length)
         {
            throw new MismatchedSizeException("Double array data predicate and array" +
                  "data to sum must have the same number of elements.");
         }

         double sumIF = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sumIF += sum[i];
            }
         }

         return sumIF;
      }

      /// <summary>
      /// Sums the integer values in an array if the function "function" evaluates to <see langword="true" />
      /// for the corresponding element value in the array "data".
      /// </summary>
      /// <param name="data">Double array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="sum">Integer array of elements to sum.</param>
      /// <returns>Integer sum of elements.</returns>
      /// <example>
      /// The following example sums elements of integer array y where the corresponding element in x is greater than zero.
      /// <code>
      /// double[] x = new double[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int[] y = new int[] { 0, 2, 4, 6, 8, 10, 12, 14, 16};
      /// int sum = StatsFn.SumIf(x, (val => val &gt; 0), y);
      /// </code>
      /// The sum variable then has the value 50.
      /// </example>
      public static int SumIf(double[] data, Func<double, bool> function, int[] sum)
      {
         // Predicate values come from the double array and summed values from the int array. The
         // lengths are checked first so no index runs past either array.
         if (data.Length != sum.Length)
         {
            throw new MismatchedSizeException("Double array data predicate and array" +
                  "data to sum must have the same number of elements.");
         }

         // The total is an int, so it follows int arithmetic. A large total wraps or throws,
         // depending on the overflow checking in effect.
         int sumIF = 0;
         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sumIF += sum[i];
            }
         }

         return sumIF;
      }

      /// <summary>
      /// Sums the double values in an array if the function "function" evaluates to <see langword="true" />
      /// for the corresponding element double value in the integer array "data".
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="sum">Double array of elements to sum.</param>
      /// <returns>Double sum of elements.</returns>
      /// <example>
      /// The following example sums elements of Double array y where the corresponding element in x is greater than zero.
      /// <code>
      /// int[] x = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// double[] y = new double[] { 0, 2, 4, 6, 8, 10, 12, 14, 16};
      /// double sum = StatsFn.SumIf(x, (val => val &gt; 0), y);
      /// </code>
      /// The sum variable then has the value 50.
      /// </example>
      public static double SumIf(int[] data, Func<double, bool> function, double[] sum)
      {
         // Each int in data is widened to double for the predicate. The matching double in sum is
         // added, never the int itself.
         if (data.Length != sum.Length)
         {
            throw new MismatchedSizeException("Double array data predicate and array" +
                  "data to sum must have the same number of elements.");
         }

         double sumIF = 0.0;
         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sumIF += sum[i];
            }
         }

         return sumIF;
      }

      /// <summary>
      /// Sums the Integer values in an array if the function "function" evaluates to <see langword="true" />
      /// for the corresponding element double value in the integer array "data".
      /// </summary>
      /// <param name="data">Integer array.</param>
      /// <param name="function">Delegate representing the function.</param>
      /// <param name="sum">Integer array of elements to sum.</param>
      /// <returns>Integer sum of elements.</returns>
      /// <example>
      /// The following example sums elements of Integer array y where the corresponding element in x is greater than zero.
      /// <code>
      /// int[] x = new int[] { 0, 1, 2, 0, 3, 4, 5, 1, 0};
      /// int[] y = new int[] { 0, 2, 4, 6, 8, 10, 12, 14, 16};
      /// int sum = StatsFn.SumIf(x, (val => val &gt; 0), y);
      /// </code>
      /// The sum variable then has the value 50.
      /// </example>
      public static int SumIf(int[] data, Func<double, bool> function, int[] sum)
      {
         // The int values in data are widened to double only for the predicate test. The total is
         // built from the sum array.
         if (data.Length != sum.Length)
         {
            throw new MismatchedSizeException("Double array data predicate and array" +
                  "data to sum must have the same number of elements.");
         }

         int sumIF = 0;
         for (int i = 0; i < data.Length; i++)
         {
            if (function(data[i]))
            {
               sumIF += sum[i];
            }
         }

         return sumIF;
      }

      #endregion

      #region Constructors
      /// <summary>
      /// Initializes a new instance of the <see cref="CenterSpace.NMath.Stats.StatsFunctions">StatsFunctions</see> class.
      /// </summary>
      public StatsFunctions()
      {

      }
      #endregion
   }
}
