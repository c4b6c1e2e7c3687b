using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
	/// <summary>
	/// Settings used by various Stats routines.
	/// </summary>
	///
	public class StatsSettings : NMathSettings
	{
		/// <summary> Constructor </summary>
		/// <remarks> Rarely used since StatsSettings has only
		/// static members.
		/// </remarks>
		public StatsSettings() {}

		/// <summary> Default value for the special missing value for doubles.
		/// </summary>
		/// The default missing value for doubles is <c>double.NaN</c>. Note
		/// that <c>double.NaN</c> is <i>not</i> equal to itself.
		public static readonly double DEFAULT_NUMERIC_MISSING_VALUE =
			double.NaN;

		/// <summary> Default value for the special missing value for ints.
		/// </summary>
		/// The default missing value ints is <c>int.MinValue</c>.
		public static readonly int DEFAULT_INTEGER_MISSING_VALUE =
			int.MinValue;

		/// <summary> Default value for the special missing value for strings.
		/// </summary>
		/// The default missing value for strings is the empty string (<c>""</c>).
		public static readonly string DEFAULT_STRING_MISSING_VALUE =
			String.Empty;

		/// <summary> Default value for the special missing value for DateTimes.
		/// </summary>
		/// The default missing value for DateTimes is DateTime.MinValue.
		public static readonly DateTime DEFAULT_DATETIME_MISSING_VALUE =
			DateTime.MinValue;

		/// <summary> Default value for the special missing value for objects.
		/// </summary>
		/// The default missing value for objects in null.
		public static readonly object DEFAULT_GENERIC_MISSING_VALUE = null;

		/// <summary> Default format for doubles. </summary>
		public static readonly string DEFAULT_NUMERIC_FORMAT = "F4";

		/// <summary> Default format for DateTime. </summary>
		public static readonly string DEFAULT_DATETIME_FORMAT = "d";

		/// <summary> Default format for integers. </summary>
		public static readonly string DEFAULT_INTEGER_FORMAT = "G";

		/// <summary> Default BiasType </summary>
		/// The value of this setting is <c>BiasType.Biased</c>.
		public static readonly BiasType DEFAULT_BIAS_TYPE = BiasType.Biased;

		/// <summary>
		/// Default value of sort order.
		/// </summary>
		/// Valid choices are SortingType.Ascending
		/// and SortingType.Descending.
		public static SortingType DEFAULT_SORTING_TYPE = SortingType.Ascending;


		/// <summary>
		/// The special value used to denote missing values for doubles
		/// </summary>
		///
		/// <remarks>
		/// <para>
		/// The default value for the NumericalMissingValue is <c>double.NaN</c>.
		/// Don't forget that double.NaN is not equal to itself.
		/// </para>
		/// </remarks>
		///
		public static double NumericMissingValue
		{
			// Because the default is NaN, callers must test for a missing double with double.IsNaN
			// rather than ==.
			get
			{
				return numMissingVal_;
			}
			set
			{
				numMissingVal_ = value;
			}
		}

		/// <summary>
		/// The special value used to denote missing values for integers
		/// </summary>
		///
		/// <remarks>
		/// <para>
		/// The default value for the IntegerMissingValue is <c>int.MinValue</c>.
		/// </para>
		/// </remarks>
		///
		public static int IntegerMissingValue
		{
			get
			{
				return intMissingVal_;
			}
			set
			{
				intMissingVal_ = value;
			}
		}

		/// <summary>
		/// The special value used to denote missing values for strings
		/// </summary>
		///
		/// <remarks>
		/// <para>
		/// The default value for the StringMissingValue is the empty string.
		/// </para>
		/// </remarks>
		///
		public static string StringMissingValue
		{
			get
			{
				return strMissingVal_;
			}
			set
			{
				strMissingVal_ = value;
			}
		}

		/// <summary>
		/// The special value used to denote missing values for DateTimes
		/// </summary>
		///
		/// <remarks>
		/// <para>
		/// The default value for the DateTimeMissingValue is <c>DateTime.MinValue</c>.
		/// </para>
		/// </remarks>
		///
		public static DateTime DateTimeMissingValue
		{
			get
			{
				return dateMissingVal_;
			}
			set
			{
				dateMissingVal_ = value;
			}
		}

		/// <summary>
		/// The special value used to denote missing values for objects
		/// </summary>
		///
		/// <remarks>
		/// <para>
		/// The default value for the GenericMissingValue is <c>null</c>.
		/// Note that this value is actually a static object.
		/// </para>
		/// </remarks>
		///
		public static object GenericMissingValue
		{
			get
			{
				return genericMissingVal_;
			}
			set
			{
				genericMissingVal_ = value;
			}
		}

		/// <summary> Default display format for numerical data. </summary>
		///
		/// <remarks>
		/// The default value is <c>"F4"</c>
		/// </remarks>
		///
		public static string NumericFormat
		{
			get
			{
				return doubleFormat_;
			}
			set
			{
				doubleFormat_ = value;
			}
		}

		/// <summary> Default display format for integer data. </summary>
		///
		/// <remarks>
		/// The default value is <c>"G"</c> (general).
		/// </remarks>
		///
		public static string IntegerFormat
		{
			get
			{
				return intFormat_;
			}
			set
			{
				intFormat_ = value;
			}
		}

		/// <summary> Default display format for DateTime data. </summary>
		///
		/// <remarks>
		/// The default value is <c>"d"</c> (short date)
		/// </remarks>
		///
		public static string DateTimeFormat
		{
			get
			{
				return dateTimeFormat_;
			}
			set
			{
				dateTimeFormat_ = value;
			}
		}

		/// <summary> Default BiasType </summary>
		/// The default value is <c>BiasType.Biased</c>.
		public static BiasType Bias
		{
			get
			{
				return biasType_;
			}
			set
			{
				biasType_ = value;
			}
		}

		/// <summary> Default sorting order. </summary>
		/// <remarks>
		/// Determines the sort order
		/// for DataFrames and DataTables. Valid choices are SortingType.Ascending
		/// and SortingType.Descending.
		/// </remarks>
		/// <value>
		/// SortingType.Ascending
		/// </value>
		public static SortingType Sorting
		{
			get
			{
				return dfSort_;
			}
			set
			{
				dfSort_ = value;
			}
		}


		/// <summary>
		/// Restores the factory defaults of all the static settings.
		/// </summary>
		///
		public static void RestoreDefaults()
		{
			// Resets only the backing fields; DEFAULT_SORTING_TYPE is not readonly, so if it has
			// been reassigned, that new value is the one restored.
			numMissingVal_ = DEFAULT_NUMERIC_MISSING_VALUE;
			intMissingVal_ = DEFAULT_INTEGER_MISSING_VALUE;
			strMissingVal_ = DEFAULT_STRING_MISSING_VALUE;
			dateMissingVal_ = DEFAULT_DATETIME_MISSING_VALUE;
			genericMissingVal_ = DEFAULT_GENERIC_MISSING_VALUE;
			doubleFormat_ = DEFAULT_NUMERIC_FORMAT;
			dateTimeFormat_ = DEFAULT_DATETIME_FORMAT;
			intFormat_ = DEFAULT_INTEGER_FORMAT;
			biasType_ = DEFAULT_BIAS_TYPE;
			dfSort_ = DEFAULT_SORTING_TYPE;
		}

		/// <summary>
		/// Compares the upper-cased text of obj against the fixed missing-value strings, so "na"
		/// and "NA" both count as missing; a null argument throws instead of counting as missing.
		/// </summary>
		internal static bool IsStringMissing( object obj )
		{
			if ( obj == null )
			{
				throw new InvalidArgumentException(
					"Argument cannot be null" );
			}
			// Upper-casing here means the entries of missingValuesStrings_ must be stored in upper
			// case to ever match.
			String _s = obj.ToString().ToUpper();
			for ( int i = 0; i < missingValuesStrings_.Length; i++ )
			{
				if ( missingValuesStrings_[ i ] == _s )
				{
					return true;
				}
			}
			return false;
		}

		private static double numMissingVal_ = DEFAULT_NUMERIC_MISSING_VALUE;
		private static int intMissingVal_ = DEFAULT_INTEGER_MISSING_VALUE;
		private static string strMissingVal_ = DEFAULT_STRING_MISSING_VALUE;
		private static DateTime dateMissingVal_ = DEFAULT_DATETIME_MISSING_VALUE;
		private static object genericMissingVal_ = DEFAULT_GENERIC_MISSING_VALUE;
		private static string doubleFormat_ = DEFAULT_NUMERIC_FORMAT;
		private static string dateTimeFormat_ = DEFAULT_DATETIME_FORMAT;
		private static string intFormat_ = DEFAULT_INTEGER_FORMAT;
		private static string[] missingValuesStrings_ = { "NA", "N.A.", "NAN",
															"", ""
														};
		private static BiasType biasType_ = DEFAULT_BIAS_TYPE;
		private static SortingType dfSort_ = DEFAULT_SORTING_TYPE;
	}
}
