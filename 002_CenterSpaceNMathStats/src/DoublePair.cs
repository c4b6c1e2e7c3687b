/*
 * A pair of doubles sorted by First, then by Second on a tie; ToString prints "(First,Second)",
 * and NaN is the pair with both parts NaN.
 */
using System;

namespace CenterSpace.NMath.Stats
{
	[Serializable]
	internal struct DoublePair : IComparable
	{
		internal double First, Second;

        internal DoublePair(double first, double second)
        { First = first; Second = second; }
        internal static readonly DoublePair NaN = new DoublePair(Double.NaN, Double.NaN);
        /// <summary>
        /// True only when both parts are NaN; a single NaN part is not enough.
        /// </summary>
        internal Boolean IsNaN { get { return Double.IsNaN(First) && Double.IsNaN(Second); } }

		public int CompareTo(Object obj)
		{
			// Unboxing fails on null or on any object that is not a DoublePair.
			var other = (DoublePair)obj;
			var result = First.CompareTo(other.First);
			if (result != 0)
				return result;
			return Second.CompareTo(other.Second);
		}

		public override String ToString()
		{
			return ("(" + First.ToString() + "," + Second.ToString() + ")");
		}
	}
}
