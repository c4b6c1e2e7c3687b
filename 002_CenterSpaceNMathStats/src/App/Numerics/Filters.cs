/*
 * Provides small serializable comparison objects, each holding one or two fixed bounds set in its
 * constructor, that decide whether a single double, int or string value stands in a given relation
 * to those bounds. The double variants override Test on DoublePredicate and also render their
 * relation as text through ToString. The int and string variants override Matches on IntCriterion
 * or StringCriterion, so they can be combined through those bases' And and Or. RangeKind chooses
 * which ends of a two-bound range count as inside.
 */
using System;

namespace App.Numerics {
    internal class Filters {

        [Serializable]
        internal class GreaterThan : CenterSpace.NMath.Stats.DoublePredicate {
            /// <summary>
            /// Fixed threshold; a NaN bound makes Test false for every input, since every ordered
            /// comparison with NaN is false.
            /// </summary>
            private double d;

            internal GreaterThan( double bound ) {
                d = bound;
            }

            /// <summary>
            /// Returns the result of value &gt; d: with bound 3, Test(3) is false and Test(3.5) is
            /// true; a NaN value also gives false.
            /// </summary>
            internal override bool Test( double value ) {
                if ( value > d ) {
                    return true;
                } else {
                    return false;
                }
            }

            /// <summary>
            /// The number is formatted with the current culture, so a bound of 2.5 may read "&gt;
            /// 2.5" or "&gt; 2,5".
            /// </summary>
            public override string ToString() {
                return "> " + d.ToString();
            }
        }

        [Serializable]
        internal class GreaterThanOrEqual : CenterSpace.NMath.Stats.DoublePredicate {
            private double d;

            internal GreaterThanOrEqual( double bound ) {
                d = bound;
            }

            /// <summary>
            /// Unlike GreaterThan, the bound itself passes: with bound 3, Test(3) is true.
            /// </summary>
            internal override bool Test( double value ) {
                if ( value >= d ) {
                    return true;
                } else {
                    return false;
                }
            }

            public override string ToString() {
                return ">= " + d.ToString();
            }
        }

        [Serializable]
        internal class LessThan : CenterSpace.NMath.Stats.DoublePredicate {
            private double d;

            internal LessThan( double bound ) {
                d = bound;
            }

            /// <summary>
            /// With bound 0, Test(-0.0) is false, because negative zero equals zero under double
            /// comparison.
            /// </summary>
            internal override bool Test( double value ) {
                if ( value < d ) {
                    return true;
                } else {
                    return false;
                }
            }

            public override string ToString() {
                return "< " + d.ToString();
            }
        }

        [Serializable]
        internal class LessThanOrEqual : CenterSpace.NMath.Stats.DoublePredicate {
            private double d;

            internal LessThanOrEqual( double bound ) {
                d = bound;
            }

            /// <summary>
            /// With bound 3, both Test(3) and Test(2.9) are true.
            /// </summary>
            internal override bool Test( double value ) {
                if ( value <= d ) {
                    return true;
                } else {
                    return false;
                }
            }

            public override string ToString() {
                return "<= " + d.ToString();
            }
        }

        [Serializable]
        internal class Equal : CenterSpace.NMath.Stats.DoublePredicate {
            private double d;

            internal Equal( double bound ) {
                d = bound;
            }

            /// <summary>
            /// Exact double equality: a computed 0.1 + 0.2 does not equal a bound of 0.3, and a NaN
            /// bound matches nothing, NaN included.
            /// </summary>
            internal override bool Test( double value ) {
                if ( value == d ) {
                    return true;
                } else {
                    return false;
                }
            }

            public override string ToString() {
                return "= " + d.ToString();
            }
        }

        [Serializable]
        internal class Between : CenterSpace.NMath.Stats.DoublePredicate {
            /// <summary>
            /// d1 is the lower end and d2 the upper; their order is not checked, so when d1 &gt; d2
            /// no value passes Test under any kind.
            /// </summary>
            private double d1, d2;
            private RangeKind type = RangeKind.Closed;

            internal Between( double lower, double upper,
                                                             RangeKind kind ) {
                d1 = lower;
                d2 = upper;
                type = kind;
            }

            /// <summary>
            /// Each case picks a strict or inclusive test for each end: with range 1 to 5, value 5
            /// passes under Closed and OpenClosed but fails under Open and ClosedOpen, and value 1
            /// passes only under Closed and ClosedOpen.
            /// </summary>
            internal override bool Test( double value ) {
                switch ( type ) {
                    case RangeKind.Open:
                        return ( value > d1 && value < d2 );
                    case RangeKind.Closed:
                        return ( value >= d1 && value <= d2 );
                    case RangeKind.ClosedOpen:
                        return ( value >= d1 && value < d2 );
                    case RangeKind.OpenClosed:
                        return ( value > d1 && value <= d2 );
                    // Reached only by a RangeKind outside the four named members, such as one made
                    // by an integer cast; such a range matches nothing.
                    default:
                        return false;
                }
            }

            /// <summary>
            /// Interval notation, with a square bracket for an inclusive end and a parenthesis for
            /// an exclusive one: lower 1, upper 5 and ClosedOpen give "[1, 5)".
            /// </summary>
            public override string ToString() {
                switch ( type ) {
                    case RangeKind.Open:
                        return "(" + d1.ToString() + ", " + d2.ToString() + ")";
                    case RangeKind.Closed:
                        return "[" + d1.ToString() + ", " + d2.ToString() + "]";
                    case RangeKind.ClosedOpen:
                        return "[" + d1.ToString() + ", " + d2.ToString() + ")";
                    case RangeKind.OpenClosed:
                        return "(" + d1.ToString() + ", " + d2.ToString() + "]";
                    // An unnamed kind yields null rather than text, so callers that print the
                    // result must allow for null.
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// The integer and string variants have no ToString override, so they print as their type
        /// name.
        /// </summary>
        [Serializable]
        internal class IntGreaterThan : CenterSpace.NMath.Stats.IntCriterion {
            private int d;

            internal IntGreaterThan( int bound ) {
                this.d = bound;
            }

            /// <summary>
            /// With bound 3, Matches(3) is false and Matches(4) is true.
            /// </summary>
            internal override bool Matches( int value ) {
                if ( value > d ) {
                    return true;
                } else {
                    return false;
                }
            }
        }

        [Serializable]
        internal class IntGreaterThanOrEqual : CenterSpace.NMath.Stats.IntCriterion {
            private int d;

            internal IntGreaterThanOrEqual( int bound ) {
                this.d = bound;
            }

            /// <summary>
            /// With bound 3, both Matches(3) and Matches(4) are true.
            /// </summary>
            internal override bool Matches( int value ) {
                if ( value >= d ) {
                    return true;
                } else {
                    return false;
                }
            }
        }

        [Serializable]
        internal class IntLessThan : CenterSpace.NMath.Stats.IntCriterion {
            private int d;

            internal IntLessThan( int bound ) {
                this.d = bound;
            }

            /// <summary>
            /// With bound 0, Matches(-1) is true and Matches(0) is false.
            /// </summary>
            internal override bool Matches( int value ) {
                if ( value < d ) {
                    return true;
                } else {
                    return false;
                }
            }
        }

        [Serializable]
        internal class IntLessThanOrEqual : CenterSpace.NMath.Stats.IntCriterion {
            private int d;

            internal IntLessThanOrEqual( int bound ) {
                this.d = bound;
            }

            /// <summary>
            /// With bound 0, Matches(0) and Matches(-1) are true.
            /// </summary>
            internal override bool Matches( int value ) {
                if ( value <= d ) {
                    return true;
                } else {
                    return false;
                }
            }
        }

        [Serializable]
        internal class IntEqual : CenterSpace.NMath.Stats.IntCriterion {
            private int d;

            internal IntEqual( int bound ) {
                this.d = bound;
            }

            /// <summary>
            /// Exact integer equality; unlike the double version there is no rounding or NaN case.
            /// </summary>
            internal override bool Matches( int value ) {
                if ( value == d ) {
                    return true;
                } else {
                    return false;
                }
            }
        }

        [Serializable]
        internal class IntBetween : CenterSpace.NMath.Stats.IntCriterion {
            /// <summary>
            /// Lower and upper ends, stored without checking their order; a reversed pair matches
            /// nothing.
            /// </summary>
            private int d1, d2;
            private RangeKind type = RangeKind.Closed;

            internal IntBetween( int lower, int upper,
                                                             RangeKind kind ) {
                d1 = lower;
                d2 = upper;
                type = kind;
            }

            /// <summary>
            /// Here !(value &gt; d2) is the same test as value &lt;= d2 for integers, so the four
            /// kinds behave as in Between; with range 1 to 5 under Open only 2, 3 and 4 pass.
            /// </summary>
            internal override bool Matches( int value ) {
                switch ( type ) {
                    case RangeKind.Open:
                        return ( value > d1 && value < d2 );
                    case RangeKind.Closed:
                        return ( value >= d1 && !( value > d2 ) );
                    case RangeKind.ClosedOpen:
                        return ( value >= d1 && value < d2 );
                    case RangeKind.OpenClosed:
                        return ( value > d1 && !( value > d2 ) );
                    default:
                        return false;
                }
            }
        }

        [Serializable]
        internal class StringGT : CenterSpace.NMath.Stats.StringCriterion {
            private string d = "";

            internal StringGT( string bound ) {
                this.d = bound;
            }

            /// <summary>
            /// CompareTo orders strings by the current culture's rules, not by character codes, so
            /// case and accent order follow that culture. A null bound sorts below every string, so
            /// every non-null value passes, and a null value throws NullReferenceException.
            /// </summary>
            internal override bool Matches( string value ) {
                return ( value.CompareTo( d ) > 0 );
            }
        }

        [Serializable]
        internal class StringGTOrEq : CenterSpace.NMath.Stats.StringCriterion {
            private string d;

            internal StringGTOrEq( string bound ) {
                this.d = bound;
            }

            internal override bool Matches( string value ) {
                // Same culture-based ordering as StringGT, with an equal string also passing.
                return ( value.CompareTo( d ) >= 0 );
            }
        }

        [Serializable]
        internal class StringLT : CenterSpace.NMath.Stats.StringCriterion {
            private string d;

            internal StringLT( string bound ) {
                this.d = bound;
            }

            internal override bool Matches( string value ) {
                // A value passes only when it sorts strictly before the bound under the current
                // culture.
                return ( value.CompareTo( d ) < 0 );
            }
        }

        internal class StringLessThanOrEqual : CenterSpace.NMath.Stats.StringCriterion {
            private string bound;

            internal StringLessThanOrEqual( string bound ) {
                this.bound = bound;
            }

            internal override bool Matches( string value ) {
                // A value passes when it sorts before the bound or equal to it under the current
                // culture.
                return ( value.CompareTo( bound ) <= 0 );
            }
        }

        [Serializable]
        internal class StringEq : CenterSpace.NMath.Stats.StringCriterion {
            private string d;

            internal StringEq( string bound ) {
                this.d = bound;
            }

            /// <summary>
            /// The string == operator compares characters ordinally, unlike the culture-based
            /// CompareTo of the other string criteria; two nulls are equal, so a null bound matches
            /// a null value.
            /// </summary>
            internal override bool Matches( string value ) {
                return ( value == d );
            }
        }

        [Serializable]
        internal class StringBetween : CenterSpace.NMath.Stats.StringCriterion {
            private string d1, d2;
            private RangeKind type = RangeKind.Closed;

            internal StringBetween( string lower, string upper,
                                                             RangeKind kind ) {
                d1 = lower;
                d2 = upper;
                type = kind;
            }

            /// <summary>
            /// Same inclusion rules as Between, with CompareTo results standing in for the order:
            /// for lower "b", upper "d" and Open, "c" passes but "b" and "d" do not.
            /// </summary>
            internal override bool Matches( string value ) {
                switch ( type ) {
                    case RangeKind.Open:
                        return ( value.CompareTo( d1 ) > 0 && value.CompareTo( d2 ) < 0 );
                    case RangeKind.Closed:
                        return ( ( value.CompareTo( d1 ) >= 0 ) && ( value.CompareTo( d2 ) <= 0 ) );
                    case RangeKind.ClosedOpen:
                        return ( value.CompareTo( d1 ) >= 0 && value.CompareTo( d2 ) < 0 );
                    case RangeKind.OpenClosed:
                        return ( value.CompareTo( d1 ) > 0 && value.CompareTo( d2 ) <= 0 );
                    default:
                        return false;
                }
            }
        }

        /// <summary>
        /// Names which range ends are inclusive: Open excludes both, Closed includes both,
        /// OpenClosed includes only the upper and ClosedOpen only the lower.
        /// </summary>
        internal enum RangeKind {
            Open,
            Closed,
            OpenClosed,
            ClosedOpen
        }
    }
}
