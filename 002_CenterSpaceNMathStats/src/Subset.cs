using System;
using System.Collections;
using CenterSpace.NMath.Core;
using App.Numerics;


namespace CenterSpace.NMath.Stats
{
	/// <summary>Represents a collection of indices.</summary>
	///
	/// <remarks>
	/// <note>
	/// The indices do not have to be unique or in any particular order, so that
	/// may be used to represent a reordering of a sequence, for example.
	/// </note>
	///
	/// In addition to storing indices, <c>Subset</c>s can also be used to
	/// generate collections of indices, e.g. arithmetic sequences, groupings
	/// according to levels of <c>Factors</c>, can be constructed as necessary.
	/// Hence a <c>Subset</c> is somewhat akin to a <c>Slice</c>.
	///
	/// For example the <c>Subset</c>s
	/// <blockquote><c>
	/// Subset s1 = new Subset(10, 2);
	/// Subset s2 = new Subset(0, 4, 2);
	/// Subset s3 = s1 + s2;</c></blockquote>
	/// represent the sequences
	/// <blockquote><c>
	/// (10, 11), (0, 2, 4, 6) and (10, 11, 0, 2, 4, 6)
	/// </c></blockquote>
	/// respectively.
	///
	/// <para>
	/// The indexing operator can be used to select a <c>Subset</c> from
	/// another <c>Subset</c>.
	/// </para>
	/// <para>
	/// A <c>Subset</c> can be used to access elements of a collection.
	/// </para>
	///
	/// </remarks>
	///
	[Serializable]
	public class Subset : IEnumerable, ICloneable
	{
		#region Indices

		private int[] indices_;
		private const string indicesName_ = "indices";
		/// <summary> The underlying vector of indices. </summary>
		public int[] Indices
		{
			get
			{
				return indices_;
			}
		}
		#endregion

		#region Constructors

		/// <summary> Constructs a Subset from an array of indices. </summary>
		public Subset( int[] indices )
		{
			// Stores the caller's array without copying, so later changes to that array, or to
			// this Subset through the indexer, ++ or --, show in both.
			indices_ = indices;
		}

		/// <summary> Constructs a Subset from a collection of indices. </summary>
		public Subset( ICollection indices )
		{
			indices_ = IntArrays.FromCollection( indices );
		}

		/// <summary>
		/// Constructs a Subset holding the positions of the true elements of
		/// a boolean array.
		/// </summary>
		public Subset( bool[] bArray )
		{
			// Sized from the true count so the second pass fills it exactly; for { false, true,
			// true } the result is (1, 2).
			indices_ = new int[ BoolArrays.CountTrue( bArray ) ];
			int count = 0;
			for ( int i = 0; i < bArray.Length; i++ )
			{
				if ( bArray[ i ] )
				{
					indices_[ count++ ] = i;
				}
			}
		}

		/// <summary> Constructs the Subset of indices from zero up to length. </summary>
		public Subset( int length ) : this( 0, length, 1 )
		{
		}

		/// <summary>
		/// Constructs the Subset of length consecutive indices beginning at start.
		/// </summary>
		public Subset( int start, int length ) : this( start, length, 1 )
		{
		}

		/// <summary>
		/// Constructs the arithmetic sequence of length indices beginning at
		/// start with the given step size.
		/// </summary>
		public Subset( int start, int length, int stepSize )
		{
			indices_ = IntArrays.Range( start, length, stepSize );
		}

		/// <summary> Constructs a Subset by concatenating subsets. </summary>
		public Subset( Subset[] subsets )
		{
			// First pass only sums lengths so the result is allocated once; order of the input
			// subsets is kept and duplicates are kept.
			int total = 0;
			for ( int i = 0; i < subsets.Length; i++ )
			{
				total += subsets[ i ].Length;
			}
			int offset = 0;
			indices_ = new int[ total ];
			for ( int i = 0; i < subsets.Length; i++ )
			{
				int length = subsets[ i ].Length;
				Array.Copy( subsets[ i ].Indices, 0, indices_, offset, length );
				offset += length;
			}
		}

		/// <summary>
		/// Leaves indices_ null; used only by Clone, which fills it.
		/// </summary>
		private Subset()
		{
		}

		#endregion

		#region Properties

		/// <summary> The first element. </summary>
		public int First
		{
			get
			{
				return indices_[ 0 ];
			}
		}

		/// <exclude/>
		public int Length
		{
			get
			{
				return indices_.Length;
			}
		}

		/// <summary> The last element. </summary>
		public int Last
		{
			get
			{
				return indices_[ indices_.Length - 1 ];
			}
		}

		/// <summary> Element at the specified position. </summary>
		public int this[ int position ]
		{
			get
			{
				if ( position < 0 || position >= indices_.Length )
				{
					throw new CenterSpace.NMath.Core.IndexOutOfRangeException( String.Format(
															"No entry for position {0}",
															position ) );
				}
				return indices_[ position ];
			}
			set
			{
				if ( position < 0 || position >= indices_.Length )
				{
					throw new CenterSpace.NMath.Core.IndexOutOfRangeException( String.Format(
															"No entry for position {0}",
															position ) );
				}
				indices_[ position ] = value;
			}
		}

		/// <summary>
		/// Selects a subset from this subset.
		/// </summary>
		public Subset this[ Subset subset ]
		{
			get
			{
				return new Subset( IntArrays.Select( indices_, subset ) );
			}
		}

		#endregion

		/// <summary>
		/// Create a new Subset by appending index to this one.
		/// </summary>
		public Subset Append( int index )
		{
			return new Subset( IntArrays.Append( indices_, index ) );
		}

		/// <exclude/>
		public override bool Equals( object o )
		{
			if ( o == null || o.GetType() != GetType() )
			{
				return false;
			}
			Subset s = (Subset) o;
			if ( s.Length != indices_.Length )
			{
				return false;
			}
			for ( int i = 0; i < s.Length; i++ )
			{
				if ( this[ i ] != s[ i ] )
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// Gets the element reference by index, wrapping around if too big.
		/// </summary>
		public int Get( int index )
		{
			// Wraps by modulo, so with indices (5, 7, 9) Get(4) returns 7; an empty subset throws
			// on division by zero, and a negative index gives a negative remainder and throws.
			return ( indices_[ index % indices_.Length ] );
		}

		/// <summary>
		/// Retrieves the enumerator.
		/// </summary>
		/// <returns>The enumerator.</returns>
		public IEnumerator GetEnumerator()
		{
			return indices_.GetEnumerator();
		}

		/// <exclude/>
		public override int GetHashCode()
		{
			// XOR of the elements ignores order, so (1, 2) and (2, 1) hash alike although Equals
			// treats them as different; a value repeated an even number of times cancels out.
			int hash = 1;
			for ( int i = 0; i < indices_.Length; i++ )
			{
				hash ^= this[ i ].GetHashCode();
			}
			return hash;
		}

		/// <summary>
		/// Returns a new Subset with a repeated subsets of indices.
		/// </summary>
		///
		/// <remarks>
		/// This subset could be shorter or longer than the length of this
		/// subset.
		/// </remarks>
		///
		public Subset Repeat( int length )
		{
			// The result may be longer than this subset by cycling through it; (3, 4) repeated to
			// length 5 gives (3, 4, 3, 4, 3).
			int[] indices = new int[ length ];
			for ( int i = 0; i < indices.Length; i++ )
			{
				indices[ i ] = Get( i );
			}
			return new Subset( indices );
		}

		/// <summary>
		/// Removes an index from this subset.
		/// </summary>
		/// <returns>This subset.</returns>
		public Subset Remove( int index )
		{
			// Removes only the first occurrence of index, and changes this instance in place.
			int _indIdx = CollectionFormatter.IndexOf( indices_, index );

			if ( _indIdx >= 0 )
			{
				indices_ = IntArrays.RemoveAt( indices_, _indIdx );
			}
			return this;
		}

		/// <summary>
		/// Reverse the indices of the subset.
		/// </summary>
		public Subset Reverse()
		{
			IntArrays.Reverse( indices_ );
			return this;
		}

		/// <summary>
		/// Splits the subset into arithmetic equal size subsets.
		/// </summary>
		///
		/// <param name="n">The number of subsets.</param>
		///
		/// <returns>
		/// An array of Subsets of equal size. The equal-sized subsets
		/// are computed with respect to the order the indices appear in
		/// this Subset. Bear in mind that if
		/// a Subset has repeated indices then this algorithm is not
		/// finding subsets with disjoint indices.
		/// </returns>
		public Subset[] Split( int n )
		{
			// n must divide the length evenly; a zero n throws a division by zero here.
			if ( indices_.Length % n != 0 )
			{
				throw new InvalidArgumentException( "Cannot split" );
			}

			// bins is the size of each part; a length of 6 split into n = 3 gives parts of 2, and
			// bin labels 0, 0, 1, 1, 2, 2.
			int bins = indices_.Length / n;
			// create the vector of bins.
			int[] index = IntArrays.Create( indices_.Length, n );
			for ( int i = 0; i < n; i++ )
			{
				IntArrays.Fill( index, i * bins, bins, i );
			}

			return Split( n, new Subset( index ) );
		}

		/// <summary>
		/// Splits the subset into subsets based on bin indices.
		/// </summary>
		///
		/// <param name="n">The number of subsets</param>
		/// <param name="binIndices">
		/// Indices determining the subset a particular index should be
		/// associated with. The index <c>indices[i]</c> is put in
		/// bin <c>binIndices[i]</c>.
		/// </param>
		///
		/// <returns>
		/// An array of Subsets, one for each bin.
		/// </returns>
		public Subset[] Split( int n, Subset binIndices )
		{
			// Each position i sends indices_[i] to bin binIndices[i], so both must have the same
			// length.
			if ( indices_.Length != binIndices.Length )
			{
				throw new MismatchedSizeException( "" );
			}

			// Create n int lists and populate them
			ArrayList _bins = new ArrayList();
			for ( int i = 0; i < n; i++ )
			{
				_bins.Add( new IntList() );
			}
			for ( int i = 0; i < indices_.Length; i++ )
			{
				int _index = binIndices[ i ];
				// A bin label outside 0 to n - 1 throws, so every label in binIndices must be
				// valid.
				if ( _index < 0 || _index >= n )
				{
					throw new InvalidArgumentException( "" );
				}
				( (IntList) _bins[ _index ] ).Add( indices_[ i ] );
			}

			// Create an array of the subsets from the int lists.
			Subset[] _indices_out = new Subset[ n ];
			for ( int i = 0; i < n; i++ )
			{
				_indices_out[ i ] = new Subset( ( (IntList) _bins[ i ] ) );
			}
			return _indices_out;
		}

		/// <summary>
		/// Returns a new Subset by reversing this one.
		/// </summary>
		public Subset ToReverse()
		{
			int[] indices = IntArrays.Clone( indices_ );
			IntArrays.Reverse( indices );
			return new Subset( indices );
		}

		/// <summary>
		/// Returns a Subset with all unique elements.
		/// </summary>
		public Subset ToUnique()
		{
			return new Subset( IntArrays.FromCollection( ( new Set( indices_, LoadState.Idle ) ).Keys ) );
		}

		/// <exclude/>
		public override string ToString()
		{
			return new IntArrays( indices_ ).ToString();
		}

		/// <summary>
		/// Removes any duplicate indices.
		/// </summary>
		public void Unique()
		{
			indices_ = IntArrays.FromCollection( ( new Set( indices_, LoadState.Idle ) ).Keys );
		}

		#region ICloneable Members

		/// <summary>
		/// Creates a copy of this <c>Subset</c>.
		/// </summary>
		public object Clone()
		{
			Subset subsetClone = new Subset();
			if ( indices_ != null )
			{
				subsetClone.indices_ = new int[ indices_.Length ];
				Array.Copy( indices_, subsetClone.indices_,
					indices_.Length );
			}
			return subsetClone;
		}

		#endregion

		#region Static Methods

		/// <summary>
		/// Creates an array of subsets determined by the levels of a factor.
		/// </summary>
		///
		/// <remarks>
		/// This method is often useful for performing summaries of
		/// data within a factor while being agnostic about what exactly the
		/// levels are. For example if a factor had the levels, "True" and
		/// "False", we may want to compute a statistical summary of a floating
		/// point data vector, grouped by these two levels. This function would
		/// allow us to do this without knowing the levels of the Factor
		/// beforehand.
		/// </remarks>
		///
		/// <param name="f">A <c>Factor</c></param>
		///
		/// <returns>
		/// An array of Subsets, one for each level of the factor f.
		/// </returns>
		///
		public static Subset[] GetGroupings( Factor f )
		{
			// f.Data holds each row's level number, so it serves as the bin label for each row
			// position 0 to Length - 1.
			Subset rows = new Subset( f.Data );
			Subset group = new Subset( rows.Length );
			return group.Split( f.NumberOfLevels, rows );
		}

		/// <summary>
		/// Creates an two-dimensional array of subsets determined by the
		/// levels of two factors.
		/// </summary>
		///
		/// <remarks>
		/// This method is often useful for performing summaries within discrete
		/// groupings of a data.
		/// </remarks>
		///
		/// <param name="f1">A <c>Factor</c></param>
		/// <param name="f2">A <c>Factor</c></param>
		///
		/// <returns>
		/// A two-dimensional array of subsets, one for each combination of
		/// levels of the factors f1 and f2.
		/// </returns>
		///
		public static Subset[,] GetGroupings( Factor f1, Factor f2 )
		{
			Subset[][] levels = new Subset[ 2 ][];
			levels[ 0 ] = GetGroupings( f1 );
			levels[ 1 ] = GetGroupings( f2 );

			Subset[,] groups = new Subset[ f1.NumberOfLevels, f2.NumberOfLevels ];
			for ( int i = 0; i < f1.NumberOfLevels; i++ )
				for ( int j = 0; j < f2.NumberOfLevels; j++ )
				{
					// Intersects the rows of level i of f1 with those of level j of f2, giving the
					// rows that share both levels.
					groups[ i, j ] = levels[ 0 ][ i ] & levels[ 1 ][ j ];
				}
			return groups;
		}


		/// <summary>
		/// Create a randomly ordered sample of indices from zero up to
		/// <paramref name="n"/>.
		/// </summary>
		///
		public static Subset Sample( int n )
		{
			int[] index = IntArrays.Range( n );
			IntArrays.Shuffle( index );
			return new Subset( index );
		}

		/// <summary>
		/// Create a randomly ordered sample of indices from zero up to
		/// <paramref name="n"/> using given seed.
		/// </summary>
		///
		public static Subset Sample( int n, int randomShuffleSeed )
		{
			// The same seed always gives the same ordering, so samples can be repeated.
			RandGenMTwist rand = new RandGenMTwist( randomShuffleSeed );
			return Sample( n, rand );
		}


		/// <summary>
		/// Create a randomly ordered sample of indices from zero up to
		/// <paramref name="n"/> using the given <c>RandGenMTwist</c>
		/// </summary>
		///
		public static Subset Sample( int n, RandGenMTwist rand )
		{
			int[] index = IntArrays.Range( n );
			IntArrays.Shuffle( index, rand );
			return new Subset( index );
		}


		/// <summary>
		/// Negates this subset.
		/// </summary>
		/// <seealso cref="Subset.operator -(Subset)"/>
		public static Subset Negate( Subset s )
		{
			return -s;
		}


		/// <summary>
		/// Postincrements this subset.
		/// </summary>
		/// <returns>The incremented subset.</returns>
		/// <seealso cref="Subset.operator ++(Subset)"/>
		public static Subset Increment( Subset s )
		{
			// operator ++ changes s in place and returns the same instance, so _tmp sees the
			// incremented values too.
			Subset _tmp = s;
			s = ++s;
			return _tmp;
		}

		/// <summary>
		/// Postdecrements this subset.
		/// </summary>
		/// <returns>The decremented subset.</returns>
		/// <seealso cref="Subset.operator --(Subset)"/>
		public static Subset Decrement( Subset s )
		{
			Subset _tmp = s;
			s = --s;
			return _tmp;
		}

		/// <summary>
		/// Adds a scalar to the subset.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, int)"/>
		public static Subset Add( Subset s, int x )
		{
			return s + x;
		}

		/// <summary>
		/// Adds two subsets.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset Add( Subset x, Subset y )
		{
			return x + y;
		}

		/// <summary>
		/// Subtracts a scalar from a subset.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator -(Subset, int)"/>
		public static Subset Subtract( Subset s, int x )
		{
			return s - x;
		}

		/// <summary>
		/// Subtracts two subsets.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator -(Subset, Subset)"/>
		public static Subset Subtract( Subset x, Subset y )
		{
			return x - y;
		}

		/// <summary>
		/// Takes the intersection of two subsets.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator &amp;(Subset, Subset)"/>
		public static Subset Intersection( Subset x, Subset y )
		{
			return x & y;
		}

		/// <summary>
		/// Takes the union of two subsets.
		/// </summary>
		/// <returns>The new subset.</returns>
		/// <seealso cref="Subset.operator |(Subset, Subset)"/>
		public static Subset Union( Subset x, Subset y )
		{
			return x | y;
		}

		#endregion

		#region Operators

		/// <summary>
		/// Converts the subset into a C# vector of integers.
		/// </summary>
		/// <param name="s">A subset.</param>
		/// <returns>A vector of integers.</returns>
		public static implicit operator int[] ( Subset s )
		{
			return s.Indices;
		}

		/// <summary>
		/// Tests if two subsets are equal.
		/// </summary>
		public static bool operator ==( Subset x, Subset y )
		{
			if ( (object) x == null )
			{
				return (object) y == null;
			}
			return x.Equals( y );
		}

		/// <summary>
		/// Tests if two subsets are inequal.
		/// </summary>
		public static bool operator !=( Subset x, Subset y )
		{
			return !( x == y );
		}

		/// <summary>
		/// Returns the subset.
		/// </summary>
		/// <remarks>
		/// This operator is supplied only for symmetry. It returns the
		/// same instance.
		/// </remarks>
		/// <param name="s">The subset.</param>
		/// <returns>The subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator + ( Subset s )
		{
			return s;
		}

		/// <summary>
		/// Negates the subset
		/// </summary>
		/// <remarks>
		/// This function is equivelent to
		/// <code>
		/// Subset Subset.Negate(Subset)
		/// </code>
		/// </remarks>
		/// <param name="s">The subset.</param>
		/// <returns>The negated subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator - ( Subset s )
		{
			int[] indices = s.Indices;
			int[] negIndices = new int[ indices.Length ];
			for ( int i = 0; i < indices.Length; i++ )
			{
				negIndices[ i ] = -indices[ i ];
			}
			return new Subset( negIndices );
		}

		/// <summary>
		/// Returns the incremented subset.
		/// </summary>
		/// <param name="s">The subset.</param>
		/// <returns>The incremented subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator ++( Subset s )
		{
			// Changes the elements of s itself rather than building a new Subset.
			for ( int i = 0; i < s.Length; i++ )
			{
				s[ i ]++;
			}
			return s;
		}

		/// <summary>
		/// Returns the decremented subset.
		/// </summary>
		/// <param name="s">The subset.</param>
		/// <returns>The decremented subset.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator --( Subset s )
		{
			for ( int i = 0; i < s.Length; i++ )
			{
				s[ i ]--;
			}
			return s;
		}

		/// <summary>
		/// Adds a scalar to a subset.
		/// </summary>
		///
		/// <param name="s">The subset.</param>
		/// <param name="x">The scalar.</param>
		/// <returns>The sum.</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator +( Subset s, int x )
		{
			int[] sums = new int[ s.Length ];
			for ( int i = 0; i < sums.Length; i++ )
			{
				sums[ i ] = s[ i ] + x;
			}
			return new Subset( sums );
		}

		/// <summary>
		/// Computes the union of two subsets.
		/// </summary>
		///
		/// <remarks>
		/// Note that this union includes repeated occurrences of the same
		/// subset, e.g.
		///  <code>
		/// Subset x = new Subset(0, 2);
		/// Subset y = new Subset(0, 4, 2);
		/// Subset z = x + y;
		/// </code>
		/// gives <c>z</c> the indices 0, 1, 0, 2, 4, 6.
		/// <para>
		/// If you need a union of disjoint indices use the Union method, e.g.
		/// <code>
		/// Subset u = Subset.Union(x, y);
		/// </code>
		/// which holds each index only once.
		/// </para>
		/// <para>
		/// Since the subsets are stored internally in int arrays the <c>+</c>
		/// operator will always be fast relative to the set operations.
		/// </para>
		/// </remarks>
		///
		public static Subset operator +( Subset x, Subset y )
		{
			// Concatenation: duplicates and the order of x then y are kept.
			return new Subset( new Subset[] { x, y } );
		}

		/// <summary>
		/// Subtracts a scalar from a subset.
		/// </summary>
		///
		/// <remarks>
		/// Unlike the <c>-</c> operator for subsets, which performs
		/// a set difference operation, the integer subtraction operator
		/// is the elementwise difference of the subset elements with
		/// a scalar.
		/// </remarks>
		///
		/// <param name="s">The subset.</param>
		/// <param name="x">The scalar.</param>
		/// <returns>The difference</returns>
		/// <seealso cref="Subset.operator +(Subset, Subset)"/>
		public static Subset operator - ( Subset s, int x )
		{
			int[] diffs = new int[ s.Length ];
			for ( int i = 0; i < diffs.Length; i++ )
			{
				diffs[ i ] = s[ i ] - x;
			}
			return new Subset( diffs );
		}

		/// <summary>
		/// Computes the set difference of two subsets.
		/// </summary>
		///
		/// <remarks>
		/// The order of the indices of <c>x</c> is kept and every occurrence
		/// of an index found in <c>y</c> is removed.
		/// </remarks>
		///
		public static Subset operator - ( Subset x, Subset y )
		{
			int[] ia = x.Indices;
			int[] ib = y.Indices;
			// Sorts a copy of y, because Array.BinarySearch needs a sorted array and y must stay
			// unchanged.
			ib = IntArrays.Clone( ib );
			Array.Sort( ib );
			bool[] bSub = new bool[ x.Length ];

			// Keep the order of x and drop every index that occurs in y
			for ( int i = 0; i < bSub.Length; i++ )
			{
				// A negative search result means the index is absent from y, so the element of x
				// is kept.
				if ( Array.BinarySearch( ib, ia[ i ] ) < 0 )
				{
					bSub[ i ] = true;
				}
			}
			// The boolean mask becomes the kept positions, which then select values from x in
			// their original order.
			return x[ new Subset( bSub ) ];
		}

		/// <summary>
		/// Computes the intersection of two subsets.
		/// </summary>
		///
		public static Subset operator & ( Subset x, Subset y )
		{
			int[] ia = x.Indices;
			int[] ib = y.Indices;
			ib = IntArrays.Clone( ib );
			Array.Sort( ib );
			bool[] bSub = new bool[ x.Length ];
			for ( int i = 0; i < bSub.Length; i++ )
			{
				// Elements of x found in y are kept in x's order, with duplicates from x kept as
				// well.
				if ( Array.BinarySearch( ib, ia[ i ] ) >= 0 )
				{
					bSub[ i ] = true;
				}
			}
			return x[ new Subset( bSub ) ];
		}

		/// <summary>
		/// Computes the union of two subsets.
		/// </summary>
		///
		/// <remarks>
		/// Note that this union discards repeated occurrences of the
		/// same index, creating a <c>Subset</c> with only unique values.
		/// </remarks>
		///
		public static Subset operator | ( Subset x, Subset y )
		{
			Subset s = new Subset( new Subset[] { x, y } );
			// Duplicates are removed after concatenation, so the result holds each index once.
			return s.ToUnique();
		}

		#endregion
	}
}
