using System;
using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    /// <summary>
    /// A One-Way Analysis of Variance Object.
    /// </summary>
    [Serializable]
    public class OneWayAnova : ICloneable
    {
        #region Fields

        private double grandMean_;
        private DoubleVector groupMeans_;
        private int[] groupSizes_;
        private object[] groupNames_;

        private OneWayAnovaTable anovaTable_;

        #endregion

        #region Constructors

        /// <summary>
        /// Constructs a <see cref="OneWayAnova"/> object with default values.
        /// </summary>
        public OneWayAnova()
        {
            anovaTable_ = new OneWayAnovaTable();
        }

        /// <summary>
        /// Constructs a <see cref="OneWayAnova"/> object by specifying group means, group SSE, and group counts.
        /// </summary>
        /// <param name="groupMeans">The group means.</param>
        /// <param name="groupSSE">The sum of squared errors per group.</param>
        /// <param name="groupCounts">The number of observations that were used in calculating each groups mean.</param>
        public OneWayAnova(DoubleVector groupMeans, DoubleVector groupSSE,
            int[] groupCounts)
            : this()
        {
            // groupSSE is not checked here. It must have at least as many entries as groupMeans,
            // or the summing loop below will index past its end.
            if ( groupMeans.Length != groupCounts.Length )
            {
                throw new InvalidArgumentException( String.Format(
                    "groupMeans has {0} entries where groupSizes has {1}",
                    groupMeans.Length, groupCounts.Length ) );
            }

            var numGroups = groupMeans.Length;
            setDefaultGroupNames( numGroups );

            groupMeans_ = (DoubleVector)groupMeans.Clone();
            groupSizes_ = new int[numGroups];
            Array.Copy( groupCounts, groupSizes_, numGroups );

            var total = 0;
            for ( int i = 0; i < numGroups; i++ )
            {
                total += groupSizes_[i];
            }

            // If the counts total zero or less, only the means, sizes and default names are
            // stored. The table is left at its default values.
            if ( total <= 0 )
            {
                return;
            }

            // The grand mean here is the average of the group means weighted by group size, which
            // equals the pooled mean. For example, means of 1 and 4 with sizes 1 and 3 give 3.25.
            grandMean_ = StatsFunctions.WeightedMean( groupMeans_.ToArray(), groupSizes_ );

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.DegressOfFreedomColName )] =
                    numGroups - 1;

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.WithinGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.DegressOfFreedomColName )] =
                    total - numGroups;

            // This call reads groupMeans_, groupSizes_ and grandMean_, so all three must be set
            // before it runs.
            setSumOfSquaresBetween();

            double sumOfSquaresWithin = 0.0;
            for ( int i = 0; i < numGroups; i++ )
            {
                sumOfSquaresWithin += groupSSE[i];
            }

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.WithinGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.SumOfSquaresColName )] =
                    sumOfSquaresWithin;

            // This must run last, because it derives mean squares, F, the p-value and the totals
            // from the degrees of freedom and sums of squares already stored.
            setOtherAnovaQuantities();
        }

        /// <summary>
        /// Constructs and initializes a <see cref="OneWayAnova"/> object with the given data.
        /// </summary>
        /// <param name="data">Array of vectors. Analysis will be
        /// performed on each vector in the array independently.</param>
        public OneWayAnova( DoubleVector[] data )
            : this()
        {
            SetData( data );
        }

        /// <summary>
        /// Constructs and initializes a <see cref="OneWayAnova"/> object with the given data.
        /// </summary>
        /// <param name="data">DoubleMatrix object.  Each column of the
        /// matrix is treated as a group.</param>
        public OneWayAnova( DoubleMatrix data )
            : this()
        {
            SetData( data );
        }

        /// <summary>
        /// Constructs and initializes a <see cref="OneWayAnova"/> object with the given data.
        /// </summary>
        /// <param name="data">A DataFrame.</param>
        /// <param name="groupColumn">The group column.</param>
        /// <param name="dataColumn">The data column.</param>
        public OneWayAnova( DataFrame data, int groupColumn, int dataColumn )
            : this()
        {
            SetData( data, groupColumn, dataColumn );
        }

        private static readonly string DEFAULT_GROUP_LEVEL_NAME = "Group ";

        #endregion

        #region Properties

        /// <summary>
        /// Gets the anova table.
        /// </summary>
        public OneWayAnovaTable AnovaTable
        {
            get { return anovaTable_; }
        }

        /// <summary>
        /// Gets the grand mean.
        /// </summary>
        public double GrandMean
        {
            get { return grandMean_; }
        }

        /// <summary>
        /// Gets the group means.
        /// </summary>
        public DoubleVector GroupMeans
        {
            get { return groupMeans_; }
        }

        /// <summary>
        /// Gets the group sizes.
        /// </summary>
        public int[] GroupSizes
        {
            get { return groupSizes_; }
        }

        /// <summary>
        /// Gets the group names.
        /// </summary>
        public object[] GroupNames
        {
            get { return groupNames_; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Sets the data.
        /// </summary>
        /// <param name="data">Array of vectors. Analysis will be
        /// performed on each vector in the array independently.</param>
        public void SetData( DoubleVector[] data )
        {
            setDefaultGroupNames( data.Length );
            setData( data );
        }

        /// <summary>
        /// Sets the data in the <see cref="OneWayAnova"/> object.
        /// </summary>
        /// <param name="data">DoubleMatrix object.  Each column of the
        /// matrix is treated as a group.</param>
        public void SetData( DoubleMatrix data )
        {
            // Each column of the matrix becomes one group, so the number of groups equals the
            // number of columns.
            var data2 = convertToArray( data );
            setDefaultGroupNames( data2.Length );
            setData( data2 );
        }

        /// <summary>
        /// Sets the data in the <see cref="OneWayAnova"/> object.
        /// </summary>
        /// <param name="data">A DataFrame with a cat column and data column.</param>
        /// <param name="groupColumn">Group column position.</param>
        /// <param name="dataColumn">Data column position.</param>
        public void SetData( DataFrame data, int groupColumn, int dataColumn )
        {
            DoubleVector[] doubleData = convertToArray( data, groupColumn,
                dataColumn );
            // Group names come from the factor levels, in the same order the groupings are built
            // in. Name lookups then match the means by index.
            setGroupNames( data, groupColumn );
            setData( doubleData );
        }

        /// <summary>
        /// Gets the sample mean for the specified group.
        /// </summary>
        /// <param name="groupNum">The group number.</param>
        public double GetGroupMean( int groupNum )
        {
            return groupMeans_[groupNum];
        }

        /// <summary>
        /// Gets the sample mean for the specified group.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        public double GetGroupMean( object groupName )
        {
            int index = Array.IndexOf( groupNames_, groupName );
            if ( index < 0 )
            {
                throw new InvalidArgumentException( "Absent group '" +
                    groupName + "'." );
            }

            return groupMeans_[index];
        }

        /// <summary>
        /// Gets the group sample size.
        /// </summary>
        /// <param name="groupNum">The group number.</param>
        public int GetGroupSize( int groupNum )
        {
            return groupSizes_[groupNum];
        }

        /// <summary>
        /// Gets the group sample size.
        /// </summary>
        /// <param name="groupName">Name of the group.</param>
        public int GetGroupSize( object groupName )
        {
            int index = Array.IndexOf( groupNames_, groupName );
            if ( index < 0 )
            {
                throw new InvalidArgumentException( "Absent group '" +
                    groupName + "'." );
            }

            return groupSizes_[index];
        }

        /// <summary>
        /// Gets the critical value of the F statistic
        /// under the null hypothesis.
        /// </summary>
        /// <param name="alpha">The alpha level.</param>
        public double FStatisticCriticalValue( double alpha )
        {
            // The test uses the upper tail, so alpha = 0.05 gives the 95th percentile of F(k-1,
            // N-k).
            FDistribution fDist = new FDistribution( anovaTable_.DegreesOfFreedomBetween,
                anovaTable_.DegreesOfFreedomWithin );
            return fDist.InverseCDF( 1.0 - alpha );
        }

        /// <summary>
        /// Creates and returns a copy of this <see cref="OneWayAnova"/> object.
        /// </summary>
        /// <returns>A copy of this <see cref="OneWayAnova"/> object</returns>
        public object Clone()
        {
            var dup = new OneWayAnova();
            dup.anovaTable_ = (OneWayAnovaTable)anovaTable_.Clone();
            dup.grandMean_ = grandMean_;
            dup.groupMeans_ = groupMeans_ == null ? null : (DoubleVector)groupMeans_.Clone();

            if ( groupSizes_ != null )
            {
                dup.groupSizes_ = new int[groupSizes_.Length];
                Array.Copy( groupSizes_, dup.groupSizes_, groupSizes_.Length );
            }

            if ( groupNames_ != null )
            {
                dup.groupNames_ = new object[groupNames_.Length];
                Array.Copy( groupNames_, dup.groupNames_, groupNames_.Length );
            }

            return dup;
        }
        #endregion Methods

        #region Object Members

        /// <summary>
        /// Returns the text of the anova table.
        /// </summary>
        /// <returns>A text representation of the anova table.</returns>
        public override string ToString()
        {
            return anovaTable_.ToString();
        }
        #endregion

        #region Internal methods

        private void setData( DoubleVector[] data )
        {
            groupMeans_ = new DoubleVector( data.Length );
            groupSizes_ = new int[data.Length];

            grandMean_ = 0.0;
            var total = 0;
            for ( int i = 0; i < data.Length; i++ )
            {
                groupMeans_[i] = NMathFunctions.NaNMean( data[i] );
                // Group sizes count only the non-NaN entries, so missing values reduce the degrees
                // of freedom.
                groupSizes_[i] = StatsFunctions.NaNCount( data[i] );
                for ( int j = 0; j < data[i].Length; j++ )
                {
                    if ( !double.IsNaN( data[i][j] ) )
                    {
                        grandMean_ += data[i][j];
                        ++total;
                    }
                }
            }
            // If every value is NaN, or there are no groups, total is 0 and the grand mean becomes
            // NaN.
            grandMean_ /= total;

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.DegressOfFreedomColName )] =
                    data.Length - 1;
            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.WithinGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.DegressOfFreedomColName )] =
                    total - data.Length;

            setSumOfSquaresBetween();
            setSumOfSquaresWithin( data );
            setOtherAnovaQuantities();
        }

        private DoubleVector[] convertToArray( DataFrame data, int groupColumn,
            int dataColumn )
        {
            Factor cat = data.GetFactor( groupColumn );
            Subset[] groupCatInds = Subset.GetGroupings( cat );
            DoubleVector[] groups = new DoubleVector[cat.NumberOfLevels];

            for ( int k = 0; k < cat.NumberOfLevels; k++ )
            {
                // groupCatInds[k] selects the rows at factor level k. The groups array is
                // therefore ordered by level, in the same order as setGroupNames.
                groups[k] = data[dataColumn, groupCatInds[k]].ToDoubleVector();
            }

            return groups;
        }

        private DoubleVector[] convertToArray( DoubleMatrix data )
        {
            var groups = new DoubleVector[data.Cols];
            for ( int k = 0; k < data.Cols; k++ )
            {
                // Each column is assumed to have the same length. A NaN in a column marks a
                // missing observation.
                groups[k] = data.Col( k );
            }

            return groups;
        }

        private void setDefaultGroupNames( int numGroups )
        {
            // The array is allocated as string[], which is an object[] through array covariance.
            // Storing a non-string into it would throw ArrayTypeMismatchException, but only
            // strings are ever stored.
            groupNames_ = new string[numGroups];

            for ( int k = 0; k < numGroups; k++ )
            {
                groupNames_[k] = DEFAULT_GROUP_LEVEL_NAME + k.ToString();
            }
        }

        private void setGroupNames( DataFrame data, int groupColumn )
        {
            Factor cat = data.GetFactor( groupColumn );
            groupNames_ = new object[cat.Levels.Length];
            Array.Copy( cat.Levels, groupNames_, cat.Levels.Length );
        }

        private void setSumOfSquaresBetween()
        {
            double sumOfSquaresBetween = 0.0;
            for ( int i = 0; i < groupMeans_.Length; i++ )
            {
                var diff = groupMeans_[i] - grandMean_;
                var diffSq = diff * diff;
                // Each squared deviation is weighted by the group size. For example, a group of 4
                // with a mean 2 above the grand mean adds 4 * 4 = 16.
                sumOfSquaresBetween += groupSizes_[i] * diffSq;
            }

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.SumOfSquaresColName )] =
                sumOfSquaresBetween;
        }

        // missing (NaN) observations are skipped
        private void setSumOfSquaresWithin( DoubleVector[] data )
        {
            double sumOfSquaresWithin = 0.0;

            for ( int i = 0; i < data.Length; i++ )
            {
                double tempSimpDev = 0.0;
                for ( int j = 0; j < data[i].Length; j++ )
                {
                    if ( !double.IsNaN( data[i][j] ) )
                    {
                        var dev = data[i][j] - groupMeans_[i];
                        tempSimpDev += dev * dev;
                    }
                }
                sumOfSquaresWithin += tempSimpDev;
            }

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.WithinGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.SumOfSquaresColName )] =
                    sumOfSquaresWithin;
        }

        private void setOtherAnovaQuantities()
        {
            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.MeanSquareColName )] =
                anovaTable_.SumOfSquaresBetween / anovaTable_.DegreesOfFreedomBetween;

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.WithinGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.MeanSquareColName )] =
                anovaTable_.SumOfSquaresWithin / anovaTable_.DegreesOfFreedomWithin;

            anovaTable_[
                anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.FstatisticColName )] =
                    anovaTable_.MeanSquareBetween / anovaTable_.MeanSquareWithin;

            FDistribution fDist = new FDistribution( anovaTable_.DegreesOfFreedomBetween,
                anovaTable_.DegreesOfFreedomWithin );

            anovaTable_[
                anovaTable_.IndexOfKey( OneWayAnovaTable.BetweenGroupsRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.PvalueColName )] =
                    1.0 - fDist.CDF( anovaTable_.FStatistic );

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.TotalRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.DegressOfFreedomColName )] =
                    anovaTable_.DegreesOfFreedomBetween +
                    anovaTable_.DegreesOfFreedomWithin;

            // The total sum of squares is built as between plus within, not from the raw data. In
            // the summary constructor it therefore follows from the size-weighted grand mean.
            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.TotalRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.SumOfSquaresColName )] =
                anovaTable_.SumOfSquaresBetween + anovaTable_.SumOfSquaresWithin;

            anovaTable_[anovaTable_.IndexOfKey( OneWayAnovaTable.TotalRowKey ),
                anovaTable_.IndexOfColumn( OneWayAnovaTable.MeanSquareColName )] =
                anovaTable_.SumOfSquaresTotal / anovaTable_.DegreesOfFreedomTotal;
        }
        #endregion Internal methods
    }
}
