using System;

namespace CenterSpace.NMath.Stats
{
	#region Class Integer
	/// <summary>
	/// Wrapper class for an integer
	/// </summary>
	/// <remarks>
	/// 
	/// <para>
	/// Mirrors the <c cref="!:java.lang.Integer">Integer</c> class in Java.
	/// Wraps the .NET type <c cref="int">int</c> in a mutable object.
	/// </para>
	/// </remarks>
	[Serializable]
	class Integer : IComparable, ICloneable
	{
		#region Constructors

		internal Integer( int i )
		{
			aInt = i;
		}
		#endregion Constructors

		#region Int Value

		/// <summary>
		/// The value of the Integer as an <c>int</c>.
		/// </summary>
		internal int IntValue
		{
			get
			{
				return aInt;
			}
		}


		#endregion Int Value

		#region Methods
		internal void SetValue( int i )
		{
			aInt = i;
		}


		internal void Add( int i )
		{
			// In an unchecked context, overflow wraps around instead of throwing.
			aInt += i;
		}

		internal void Increment()
		{
			++aInt;
		}

		internal void Reset()
		{
			aInt = 0;
		}

		internal void Subtract( int i )
		{
			aInt -= i;
		}

		internal void Decrement()
		{
			--aInt;
		}

		#endregion Methods

		#region System.Object Overrides

		/// <summary>
		/// String representation of the object. 
		/// </summary>
		public override string ToString()
		{
			return aInt.ToString();
		}
		#endregion System.Object Overrides

		#region IComparable Members

		public int CompareTo( object obj )
		{
			// A non-Integer argument throws InvalidCastException; null passes the cast and then
			// throws NullReferenceException at other.aInt.
			Integer other = ( Integer ) obj;
			return aInt.CompareTo( other.aInt );
		}
		#endregion IComparable Members

		#region ICloneable Members

		public object Clone()
		{
			// The copy holds its own int, so later changes to either object do not affect the
			// other.
			return new Integer( aInt );
		}

		#endregion ICloneable Members

		#region Fields
		private int aInt;
		#endregion Fields
	}
	#endregion Class Integer
}
