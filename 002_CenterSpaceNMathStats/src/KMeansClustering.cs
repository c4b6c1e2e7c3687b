using System;

using CenterSpace.NMath.Core;

namespace CenterSpace.NMath.Stats
{
    /// <summary>
    /// Represents a K-Means clustering of objects.
    /// </summary>
    /// 
    /// <remarks>
    /// K-Means clustering builds a hard partition of clusters that minimizes the objective function
    /// 
    /// <blockquote>
    ///   SUM_(k = 1,K) SUM_(i in C(k)) ||x_i - m_k||^2
    /// </blockquote>
    ///   
    /// where SUM_(i in C(k)) ||x_i - m_k||^2 represents the within cluster sum of squares for k-th 
    /// cluster given the <i>n</i>-dimensional mean, <i>m_k</i>, of the cluster.
    /// </remarks>
    ///    
    /// <example>
    /// 
    /// <para>The following example creates a 3-Means clustering and plots the results.
    /// With the Iris flower data set
    /// (Fisher, 1936; Anderson, 1935), we know that there are three varieties of iris, and 
    /// we know what the true labels for the data should be.</para>
    /// 
    /// <code lang="C#">
    /// DataFrame data = new DataFrame();
    /// DataFrameIodbcUtils.LoadDataFrame(data, "iris");
    /// 
    /// KMeansClustering kmeans = new KMeansClustering(data);
    /// kmeans.Cluster(3,new RandGenMTwist(0));
    /// 
    /// IData truth = (IData)data["Variety"];
    /// IData clust = kmeans.Clusters.ToDataCategorical();
    /// plot.MultiPlot(data, new IData[][] { new IData[] { truth }, new IData[] { clust } },
    ///   LayoutType.GridHorizontal, PlotType.Correlation );
    ///  </code>
    ///  
    /// <img src="KMeans1.gif"/>
    /// </example>
    /// 
    /// <seealso cref="StatsFunctions.KMeansSolution(DoubleMatrix, DoubleMatrix[], int, out int[], int, out int[])"/>
    /// <seealso cref="HierarchicalClustering"/>
    [Serializable]
    public class KMeansClustering : ICloneable
    {
        #region Types
        #region Starting Methods For K-Means Algorithm
        /// <summary>
        /// Starting methods for 
        /// </summary>
        public enum Start
        {
            /// <summary>
            /// Selects the initial centers by sampling observations randomly.
            /// </summary>
            /// <remarks>
            /// <para>Uses a default pseudo-random number generator to choose the initial clusters.</para>
            /// <para><see cref="Subset.Sample()">Source</see></para>
            /// </remarks>
            /// <seealso cref="Subset.Sample()"/>
            Random,

            /// <summary>
            /// <para>Selects the initial clusters according to the paper 
            /// 'Ensemble Clustering using Semidefinite Programming' (Singh &amp; Soc).</para>
            /// </summary>
            /// <remarks>
            /// <para><see cref="StatsFunctions.InitialCenters(DoubleMatrix, int)">Source</see></para>
            /// </remarks>
            /// <seealso cref="StatsFunctions.InitialCenters(DoubleMatrix, int)"/>
            QuickCluster
        }
        #endregion
        #endregion

        #region Fields
        //
        // Data
        //

        // Data points to cluster.  They lie in R^(p)
        protected DoubleMatrix data_;

        // Initial cluster centers
        protected DoubleMatrix initialCenters_;

        // Partition into k clusters (i.e. K centered ellipsoids of smallest volume)
        protected DoubleMatrix finalCenters_;

        // Cluster membership
        protected ClusterSet clusters_;

        // Within cluster sum of squares by cluster
        protected DoubleVector withinss_;

        // number of observations in each cluster
        protected int[] sizes_;

        // number of single-point steps across both transfer passes
        protected int iter_;

        // maximum number of iterations
        protected int max_;

        // Removal costs per point, kept between transfer passes
        [NonSerialized]
        private DoubleVector di2_;

        // Live stamps per cluster, kept between optimal-transfer passes
        [NonSerialized]
        private int[] live_;
        #endregion

        #region Serialization Support
        private const string kDataTag = "Data";
        private const string kInitialCentersTag = "InitialCenters";
        private const string kFinalCentersTag = "FinalCenters";
        private const string kClustersTag = "Clusters";
        private const string kWithinSumOfSquaresTag = "WithinSumOfSquares";
        private const string kSizesTag = "Sizes";
        private const string kIterationsTag = "Iterations";
        private const string kMaxIterationsTag = "MaxIterations";
        #endregion

        #region Constructors
        /// <summary>
        /// Creates a clustering from a matrix of observations.
        /// </summary>
        /// <param name="data"><m>data</m> matrix of observations to cluster</param>
        /// <param name="maxIterations">maximum number of assignment iterations before force
        /// class center update and reassignment.</param>
        public KMeansClustering( DoubleMatrix data, int maxIterations )
        {
            data_ = data;
            max_ = maxIterations;

        }

        /// <summary>
        /// Creates a clustering from a matrix of observations.
        /// </summary>
        /// <param name="data"><m>data</m> matrix of observations to cluster</param>
        public KMeansClustering( DoubleMatrix data ) : this( data, DefaultMaxIterations ){}



        /// <summary>
        /// Creates a clustering from a data frame.
        /// </summary>
        /// <remarks>The data in the frame must be double data or convertable to doubles.  The frame should be
        /// properly scaled already.</remarks>
        /// <param name="data">the data frame to cluster.</param>
        /// <param name="maxIterations">maximum number of assignment iterations before force
        /// class center update and reassignment.</param>
        public KMeansClustering( DataFrame data, int maxIterations ) : this( data.ToDoubleMatrix(), maxIterations ) { }


        /// <summary>
        /// Creates a clustering from a data frame.
        /// </summary>
        /// <remarks>The data in the frame must be double data or convertable to doubles.  The frame should be
        /// properly scaled already.</remarks>
        /// <param name="data">the data frame to cluster.</param>
        public KMeansClustering( DataFrame data ) : this( data.ToDoubleMatrix(), DefaultMaxIterations ) { }
        #endregion

        #region Construction
        /// <summary>
        /// Constructs an empty clustering. Needed for serialization.
        /// </summary>
        protected KMeansClustering() { }
        #endregion

        #region Public Properties
        /// <summary>
        /// The default maximum number of update-assignment iterations.
        /// </summary>
        protected static int DEFAULT_MAX_ITER = 1000;

        /// <summary>
        /// The default maximum number of update-assignment iterations.
        /// </summary>
        public static int DefaultMaxIterations
        {
            get { return DEFAULT_MAX_ITER; }
            set
            {
                // This is a static value shared across all instances. Changing it affects only
                // instances constructed afterwards, which copy it into max_.
                DEFAULT_MAX_ITER = value;
            }
        }

        /// <summary>
        /// Gets and sets the data matrix.
        /// </summary>
        public DoubleMatrix Data 
        { 
            get { return data_; }
            set { data_ = value; }
        }

        /// <summary>
        /// Gets the number of data observations.
        /// </summary>
        public int N { get { return data_.Rows; } }

        /// <summary>
        /// Gets the number of clusters.
        /// </summary>
        public int K
        {
            // K reports 0 until a clustering has been run.
            get { return ( finalCenters_ == null ) ? 0 : finalCenters_.Rows; }
        }

        /// <summary>
        /// Gets the initial cluster centers.
        /// </summary>
        public DoubleMatrix InitialCenters
        {
            get { return initialCenters_; }
        }

        /// <summary>
        /// Gets the final cluster centers.
        /// </summary>
        public DoubleMatrix FinalCenters
        {
            get { return finalCenters_; }
        }

        /// <summary>
        /// Gets the cluster membership of the observations.
        /// </summary>
        public ClusterSet Clusters
        {
            get { return clusters_; }
        }


        /// <summary>
        /// Gets the within cluster sum of squares by cluster.
        /// </summary>
        /// <value>Vector of within cluster sum of squares, one component per cluster</value>
        public DoubleVector WithinSumOfSquares
        {
            get { return withinss_; }
        }

        /// <summary>
        /// Gets the vector of sizes.
        /// </summary>
        /// <value>Vector of within cluster size, one component per cluster</value>
        public int[] Sizes
        {
            get { return sizes_; }
        }

        /// <summary>
        /// Gets or sets the maximum number of iterations.
        /// </summary>
        /// <remarks>If the maximum  number of assignemnt-update iterations are met before
        /// convergence the result is returned and <see cref="MaxIterationsMet"/> is true.</remarks>
        public int MaxIterations
        {
            get { return max_; }
            set
            {
                max_ = value;
            }
        }

        /// <summary>
        /// Gets the number of iterations in the last clustering.
        /// </summary>
        public int Iterations
        {
            get { return iter_; }
        }

        /// <summary>
        /// Gets whether the maximum number of iterations in the last clustering were met before convergence.
        /// </summary>
        public bool MaxIterationsMet
        {
            // This is also true when the run converged on exactly the last allowed step.
            get { return iter_ == max_; }
        }
        #endregion

        #region IClonable Methods
        /// <summary>
        /// Clone the current object into a new instance.
        /// </summary>
        /// <returns>
        /// A clone of the current object.
        /// </returns>
        public object Clone()
        {
            return new KMeansClustering 
            { 
                data_ = this.data_,
                initialCenters_ = this.initialCenters_,
                finalCenters_ = this.finalCenters_,
                clusters_ = this.clusters_, 
                withinss_ = this.withinss_,
                sizes_ = this.sizes_,
                iter_ = this.iter_,
                max_ = this.max_
            };
        }
        #endregion

        #region Cluster Methods
        /// <summary>
        /// Given specified initial centroids, performs K-Means clustering.
        /// </summary>
        /// <param name="centers">initial centroids</param>
        /// <returns>Clustering of data into <paramref name="centers"/>.Rows clusters.</returns>
        public ClusterSet Cluster( DoubleMatrix centers )
        {
            // Centres must have the same dimension as the observations and between 1 and N rows.
            // The k == 1 and k == N shortcuts in ClusterLocal rely on this range.
            if( centers.Cols != data_.Cols  )
            {
                throw new InvalidArgumentException( "Centers (" + centers.Cols + 
                    ") must have same number of columns as data (" + data_.Cols + ")." ); 
            }

            if( centers.Rows <= 0 || centers.Rows > data_.Rows )
            {
                throw new InvalidArgumentException(
                    "Number of clusters must be between 1 and the number of data points (" + 
                    data_.Rows + ")." ); 
            }

            initialCenters_ = centers;
            return ClusterLocal();
        }

        /// <summary>
        /// Creates a clustering of the data into <paramref name="k"/> clusters.  Uses a default
        /// pseudo-random number generator to choose the initial clusters.
        /// </summary>
        /// <param name="k">the number of clusters</param>
        /// <returns>Clustering of data into <paramref name="k"/> clusters.</returns>
        /// <see cref="Cluster(int, Start)"/>
        public ClusterSet Cluster( int k )
        {
            return ClusterLocal( k, Start.Random, null );
        }

        /// <summary>
        /// Creates a clustering of the data into <paramref name="k"/> clusters.  
        /// </summary>
        /// <param name="k">the number of clusters</param>
        /// <param name="rnd">the uniform random sequence to use in arbitrary initial center generation</param>
        /// <returns>Clustering of data into <paramref name="k"/> clusters.</returns>
        /// <see cref="Cluster(int, Start)"/>
        public ClusterSet Cluster( int k, RandGenMTwist rnd )
        {
            return ClusterLocal( k, Start.Random, rnd );
        }

        /// <summary>
        /// Creates a clustering of the data into <paramref name="k"/> clusters using the
        /// specified start method for selecting the initial k centroids.
        /// </summary>
        /// <remarks>The distance function
        /// used is fixed as the squared 2 norm. Uses a default random number generator in 
        /// selecting initial clusters if <paramref name="start"/> is <see cref="Start.Random"/>.</remarks>
        /// <param name="k">the number of clusters</param>
        /// <param name="start">the initialization method for the k centroids.</param>
        /// <returns>Clustering of data into <paramref name="k"/> clusters.</returns>
        public ClusterSet Cluster( int k, Start start )
        {
            return ClusterLocal( k, start, null );
        }


        /// <summary>
        /// Chooses the k initial centroids, then runs Hartigan and Wong's k-means from them.
        /// </summary>
        /// <param name="k">the number of clusters to calculate and return.</param>
        /// <param name="start">the initialization method for the k centroids.</param>
        /// <param name="rnd">the uniform random sequence to use if Start.Random is used.</param>
        /// <returns>cluster assignments and mean vectors</returns>
        private ClusterSet ClusterLocal( int k, Start start, RandGenMTwist rnd )
        {
            if( k <= 0 || k > data_.Rows )
            {
                throw new InvalidArgumentException( "Number of clusters must be between 1 and the number of data points (" + data_.Rows + ")." ); 
            }

            // The empty array is replaced in every reachable branch of the switch.
            int[] indices = new int[ 0 ]; // Work around VS' Unassigned variable warning
            switch( start )
            {
                case Start.Random:
                    // Subset.Sample returns a permutation of all row indices. Only the first k are
                    // used as starting centres.
                    indices = 
                        ( rnd == null ) ? Subset.Sample( data_.Rows ) : Subset.Sample( data_.Rows, rnd );
                    break;
                case Start.QuickCluster:
                    indices = StatsFunctions.InitialCenters( data_, k );
                    break;
                default:
                    throw new InvalidArgumentException( "Unknown Start method: " + start.ToString() );
            }

            initialCenters_ = new DoubleMatrix( k, data_.Cols );
            for( int i = 0; i < initialCenters_.Rows; ++i )
            {
                initialCenters_[i, Slice.All] = data_.Row( indices[i] );
            }
            return ClusterLocal();
        }

        /// <summary>
        /// Performs K-means clustering using the initial centroids in the 
        /// data member <m>initialCenters</m> which must have been set before calling cluster.
        /// </summary>
        private ClusterSet ClusterLocal()
        {
            finalCenters_ = (DoubleMatrix)initialCenters_.Clone();
            withinss_ = new DoubleVector( finalCenters_.Rows );
            sizes_ = new int[finalCenters_.Rows];
            iter_ = 1;

            int[] classes = new int[data_.Rows];
            Slice allCols = Slice.All;
            int i, j;  
            int clusteri;
            double dij;
            bool[] move;
            int[] changed;
            DoubleVector dic2;
            DoubleVector dc2;

            // With a single cluster the result is fixed: every point is in cluster 0, the centre
            // is the column mean, and no iteration runs. iter_ stays at 1.
            if( finalCenters_.Rows == 1 )
            {
                Array.Clear( classes, 0, classes.Length );

                finalCenters_ = new DoubleMatrix( 1, data_.Cols );
                finalCenters_[0, allCols] = NMathFunctions.Mean( data_ );
                sizes_[0] = data_.Rows;
                for( i = 0; i < data_.Rows; ++i )
                {
                    withinss_[0] += ( data_[i, allCols] - finalCenters_[0, allCols]).TwoNormSquared();
                }
                clusters_ = new ClusterSet( classes );
                return clusters_;
            }

            // When k equals N, each point is its own cluster. withinss_ stays all zero and the
            // returned centres are a copy of the data.
            if( finalCenters_.Rows == data_.Rows )
            {
                finalCenters_ = (DoubleMatrix)data_.Clone();
                int n = classes.Length;
                for( i = 0; i < n; ++i )
                {
                    classes[i]  = i;
                    sizes_[i] = 1;
                }
                clusters_ = new ClusterSet( classes );
                return clusters_;
            }

            // Additional space for Hartigan and Wong (1979) quantities
            int[] secondClass = new int[data_.Rows];
            // The set of indices to move
            move = new bool[finalCenters_.Rows];
            changed = new int[finalCenters_.Rows];
            dic2 = new DoubleVector( finalCenters_.Rows );
            dc2 = new DoubleVector( finalCenters_.Rows );

            //
            // Get initial cluster membership
            //
            for( i = 0; i < data_.Rows; ++i )
            {
                classes[i] = 0;
                secondClass[i] = 1;
                double d0 = ( data_[i, allCols] - finalCenters_[0, allCols] ).TwoNormSquared();
                double d1 = ( data_[i, allCols] - finalCenters_[1, allCols] ).TwoNormSquared();
                if( d1 < d0 )
                {
                    classes[i] = 1;
                    secondClass[i] = 0;
                    double tmp = d0;
                    d0 = d1;
                    d1 = tmp;
                }
                for( j = 2; j < finalCenters_.Rows; ++j )
                {
                    dij = ( data_[i, allCols] - finalCenters_[j, allCols]).TwoNormSquared();
                    if( dij < d1 )
                    {
                        if( d0 <= dij )
                        {
                            d1 = dij;
                            secondClass[i] = j;
                        }
                        else
                        {
                            d1 = d0;
                            secondClass[i] = classes[i];
                            d0 = dij;
                            classes[i] = j;
                        }
                    }
                }
            }

            //
            // Initial setup
            // 
            for( j = 0; j < finalCenters_.Rows; ++j )
            {
                sizes_[j] = 0;
                move[j] = false;
            }
            // The starting centres are used only to assign points. From here on the centres become
            // the means of their assigned points.
            finalCenters_ = new DoubleMatrix( finalCenters_.Rows, finalCenters_.Cols );

            for( i = 0; i < data_.Rows; ++i )
            {
                clusteri = classes[i];
                ++sizes_[clusteri];
                finalCenters_[clusteri, allCols] += data_[i, allCols];
            }

            // An empty cluster has no mean, and the size-based ratios below would divide by zero,
            // so it is rejected. This can happen when two starting centres are identical.
            for( i = 0; i < sizes_.Length; ++i )
            {
                if( sizes_[i] == 0 )
                {
                    throw new NMathException( "Zero size cluster." );
                }
            }

            for( j = 0; j < finalCenters_.Rows; ++j )
            {
                int r = sizes_[j];
                finalCenters_[j, allCols] /= r;
                // dic2 holds n/(n+1), the factor for adding a point to the cluster, and dc2 holds
                // n/(n-1), the factor for removing one. For example, with n = 4, dic2 = 0.8 and
                // dc2 = 4/3.
                dic2[j] = ( (double)r ) / ( r + 1 );
                if( r > 1 )
                {
                    dc2[j] = ( (double)r ) / ( r - 1 );
                }
                else
                {
                    dc2[j] = double.MaxValue;
                }
                // Every cluster starts as live and changed, so the first pass evaluates all
                // points.
                move[j] = true;
                changed[j] = -1;
            }


            di2_ = new DoubleVector( data_.Rows );
            live_ = new int[finalCenters_.Rows];
            int stepsWithoutTransfer = 0;

            // Main Loop
            //
            while( iter_ < max_ )
            {
                // The two phases run in order: an optimal-transfer pass over all clusters, then a
                // quick-transfer pass that only considers each point's two recorded clusters.
                OptimalTransferPass( ref classes, dc2, dic2, ref move, ref stepsWithoutTransfer, ref secondClass, ref changed, allCols );
                
                // optimal partition found 
                if( stepsWithoutTransfer == data_.Rows ) break;

                QuickTransferPass( ref classes, dc2, dic2, ref move, ref stepsWithoutTransfer, ref secondClass, ref changed, allCols );

                // Convergence for k = 2
                if( finalCenters_.Rows == 2 )
                {
                    break;
                }

                // Clearing the stamps to 0 makes OptimalTransferPass skip recomputing di2 for clusters
                // that did not change in the quick-transfer phase.
                for( int r = 0; r < changed.Length; ++r )
                {
                    changed[r] = 0;
                }
            }

            // The centres are rebuilt from the final assignment instead of the incrementally
            // updated ones, so rounding drift from repeated running-mean updates does not reach
            // the reported centres or sums of squares.
            finalCenters_ = new DoubleMatrix( finalCenters_.Rows, finalCenters_.Cols );
            withinss_ = new DoubleVector( finalCenters_.Rows );
            for( i = 0; i < data_.Rows; ++i )
            {
                clusteri = classes[i];
                finalCenters_[clusteri, allCols] += data_[i, allCols];
            }
            for( j = 0; j < finalCenters_.Rows; ++j )
            {
                finalCenters_[j, allCols] /= ((double)sizes_[j]);
            }
            for( i = 0; i < data_.Rows; ++i )
            {
                clusteri = classes[i];
                withinss_[clusteri] += ( data_[i, allCols] - finalCenters_[clusteri, allCols] ).TwoNormSquared();
            }
            clusters_ = new ClusterSet( classes );
            return clusters_;
        }

        private void OptimalTransferPass( ref int[] classes, DoubleVector dc2, DoubleVector dic2, ref bool[] move, ref int stepsWithoutTransfer, ref int[] secondClass, ref int[] changed, Slice allCols )
        {
            int clusteri, clusterj, k;
            double dj2, dij, ej2;
            DoubleVector di2 = di2_;
            int[] live = live_;
            for( int j = 0; j < finalCenters_.Rows; ++j )
            {
                if( move[j] )
                {
                    live[j] = data_.Rows + 1;
                }
            }

            for( int i = 0; i < data_.Rows; ++i )
            {
                // iter_ counts single-point steps across both phases, not whole passes. Stopping
                // exactly at max_ is what makes MaxIterationsMet report iter_ == max_.
                if( iter_ == max_ ) return;
                ++iter_;
                ++stepsWithoutTransfer;
                clusteri = classes[i];
                clusterj = secondClass[i];
                k = clusterj;

                if( sizes_[clusteri] > 1 )
                {
                    // la[i]
                    if( changed[clusteri] != 0 )
                    {
                        dij = ( data_[i, allCols] - finalCenters_[clusteri, allCols] ).TwoNormSquared();
                        di2[i] = dij * dc2[clusteri];
                    }

                    dj2 = ( data_[i, allCols] - finalCenters_[clusterj, allCols] ).TwoNormSquared() * dic2[clusterj];
                    // determine if any cluster is closer to this point 
                    // than cluster[i]. j indexes the clusters.

                    for( int j = 0; j < finalCenters_.Rows; ++j )
                    {
                        // A candidate j is scanned whenever either the point's own cluster or
                        // the candidate cluster has a live stamp beyond i.
                        if( live[clusteri] > i || live[j] > i  )
                        {
                            // live[j] > i.  true cluster j was updated in the 
                            // most recent cycle.
                            // live[clusteri] > i. true cluster i was update in the most recent cycle.
                            // live[clusterj] > i. same for cluster j
                            // In other words, (clusteri / j) did not move or was best or second best choice
                            // for this point in the last cycle so it can't possibly be best for this
                            // iteration. distance measures are only worth evaluating if either cluster i
                            // or j was modified in the last cycle.
                            if( clusteri != j && k != j )
                            {
                                // The cost of adding point i to cluster j is dij * n_j/(n_j+1).
                                // Dividing the best cost so far by dic2[j] lets the raw squared
                                // distance be compared directly. For example, with dj2 = 6 and n_j
                                // = 2, ej2 = 6 / (2/3) = 9.
                                ej2 = dj2 / dic2[j];
                                dij = ( data_[i, allCols] - finalCenters_[j, allCols] ).TwoNormSquared();

                                if( dij < ej2 )
                                {
                                    dj2 = dij * dic2[j];
                                    clusterj = j;
                                }
                            }
                        }
                    }

                    // If di2 <= dj2, point i cannot be transferred
                    if( di2[i] <= dj2 )
                    {
                        secondClass[i] = clusterj;
                    }
                    else
                    {
                        // Optimal switch found, proceed with the move
                        classes[i] = clusterj;
                        secondClass[i] = clusteri;

                        stepsWithoutTransfer = 0;

                        // Stamping both clusters with N + i keeps them live through the rest of
                        // this pass and, after the post-loop subtraction of N, up to point i of
                        // the next pass.
                        live[clusteri] = live[clusterj] = data_.Rows + i;
                        // changed counts steps from 1, as n1c does in the quick-transfer pass, so
                        // that pass recomputes di2 for this point, which now sits in clusterj.
                        changed[clusteri] = changed[clusterj] = i + 1;

                        double ni = sizes_[clusteri];
                        double nir = ni - 1;
                        double nj = sizes_[clusterj];
                        double njr = nj + 1;
                        // These are exact running-mean updates. Removing x from a mean m of n
                        // points gives (m*n - x)/(n-1). For example, with m = 4, n = 3 and x = 6,
                        // the result is (12 - 6)/2 = 3. The guard sizes_[clusteri] > 1 keeps nir
                        // from being zero.
                        finalCenters_[clusteri, allCols] = ( finalCenters_[clusteri, allCols] * ni - data_[i, allCols] ) / nir;
                        finalCenters_[clusterj, allCols] = ( finalCenters_[clusterj, allCols] * nj + data_[i, allCols] ) / njr;
                        --sizes_[clusteri];
                        ++sizes_[clusterj];
                        // The ratios must be refreshed after the size changes, because the
                        // transfer tests above read them on the next point. A cluster left with
                        // one member gets dc2 = double.MaxValue, so its sole member always looks
                        // costly to remove.
                        dic2[clusteri] = nir / ni;
                        if( nir > 1 )
                        {
                            dc2[clusteri] = nir / ( nir - 1 );
                        }
                        else
                        {
                            dc2[clusteri] = double.MaxValue;
                        }
                        dc2[clusterj] = njr / nj;
                        dic2[clusterj] = njr / ( njr + 1 ); // Needed for transfer logic
                    }
                }

                // stepsWithoutTransfer is reset to 0 by any transfer. Reaching N means a full run of
                // N consecutive points has passed with no transfer, so the caller treats the
                // partition as converged.
                if( stepsWithoutTransfer == data_.Rows ) return;
            }

            // Post-loop cleanup

            for( int j = 0; j < move.Length; ++j )
            {
                move[j] = false;
                live[j] -= data_.Rows;
            }
            
       }

        private void QuickTransferPass( ref int[] classes, DoubleVector dc2, DoubleVector dic2, ref bool[] move, ref int stepsWithoutTransfer, ref int[] secondClass, ref int[] changed, Slice allCols )
        {
            int clusteri, clusterj;
            double dj2, ej2;
            DoubleVector di2 = di2_;
            double nir, ni, nj, njr;
            int n1i = 0;
            int n1c = 0;

            // Passes over all points repeat until one of the returns inside fires. There is no
            // other exit.
            while(true)
            {
            for( int i = 0; i < data_.Rows; ++i )
            {
                if( iter_ == max_ ) return;
                ++iter_;
                ++n1i;
                ++n1c;
                clusteri = classes[i];
                clusterj = secondClass[i];

                if( sizes_[clusteri] > 1 )
                {

                    // la[i]
                    if( changed[clusteri] >= n1c )
                    {
                        di2[i] = dc2[clusteri] * ( data_[i, allCols] - finalCenters_[clusteri, allCols] ).TwoNormSquared();
                    }

                    // Last time examined
                    if( changed[clusteri] > n1c || changed[clusterj] > n1c )
                    {
                        // This mirrors the test in OptimalTransferPass, restricted to the recorded
                        // second-best cluster. A transfer happens when dj2 * dic2[clusterj] <
                        // di2[i].
                        ej2 = di2[i] / dic2[clusterj];
                        dj2 = ( data_[i, allCols] - finalCenters_[clusterj, allCols] ).TwoNormSquared();

                        if( dj2 < ej2 )
                        {
                            n1i = 0;
                            stepsWithoutTransfer = 0;

                            move[clusteri] = move[clusterj] = true;
                            changed[clusteri] = changed[clusterj] = n1c + data_.Rows;

                            ni = sizes_[clusteri];
                            nir = ni - 1;
                            nj = sizes_[clusterj];
                            njr = nj + 1;
                            finalCenters_[clusteri, allCols] = ( finalCenters_[clusteri, allCols] * ni - data_[i, allCols] ) / nir;
                            finalCenters_[clusterj, allCols] = ( finalCenters_[clusterj, allCols] * nj + data_[i, allCols] ) / njr;
                            --sizes_[clusteri];
                            ++sizes_[clusterj];
                            dic2[clusteri] = nir / ni;
                            if( nir > 1 )
                            {
                                dc2[clusteri] = nir / ( nir - 1 );
                            }
                            else
                            {
                                dc2[clusteri] = double.MaxValue;
                            }
                            dc2[clusterj] = njr / nj;
                            dic2[clusterj] = njr / ( njr + 1 ); // Needed for transfer logic

                            classes[i] = clusterj;
                            secondClass[i] = clusteri;
                        }
                    }
                }
                // n1i is reset on every transfer, so this loop only ends after N consecutive steps
                // with no quick transfer, or when the iteration cap is hit.
                if( n1i == data_.Rows ) return;
            }
            }
        }
        #endregion
    }
}
