using System;
using System.Collections.Generic;

namespace CenterSpace.NMath.Stats
{
  /// <summary>
  /// The result of a clustering: the cluster number of each point.
  /// </summary>
  [Serializable]
  public class ClusterSet
  {
    private int[] clusters_;

    /// <summary>
    /// Creates a cluster set from the cluster number of each point.
    /// </summary>
    /// <param name="clusters">Cluster numbers 0, 1, ... one per point.</param>
    public ClusterSet( int[] clusters )
    {
      clusters_ = (int[])clusters.Clone();
    }

    /// <summary>
    /// Gets the cluster number of the given point.
    /// </summary>
    public int this[int point]
    {
      get { return clusters_[point]; }
    }

    /// <summary>
    /// Gets the cluster numbers of all points.
    /// </summary>
    public int[] Clusters
    {
      get { return (int[])clusters_.Clone(); }
    }

    /// <summary>
    /// Gets the number of clusters (the largest cluster number plus one).
    /// </summary>
    public int NumberOfClusters
    {
      get
      {
        int max = -1;
        foreach ( int c in clusters_ )
        {
          max = Math.Max( max, c );
        }
        return max + 1;
      }
    }

    /// <summary>
    /// Returns the points that belong to the given cluster.
    /// </summary>
    public Subset Cluster( int k )
    {
      List<int> points = new List<int>();
      for ( int i = 0; i < clusters_.Length; i++ )
      {
        if ( clusters_[i] == k )
        {
          points.Add( i );
        }
      }
      return new Subset( points.ToArray() );
    }
  }
}
