/*
 * Defines abstract integer and string match tests, each with one abstract Matches, plus static And
 * and Or factories that wrap an array of criteria in a private composite. The composites are
 * criteria themselves, so combined results can be nested, and each composite checks its members in
 * array order and stops at the first one that decides the answer.
 */
namespace CenterSpace.NMath.Stats
{
    [System.Serializable]
    internal abstract class IntCriterion
    {
        internal abstract bool Matches(int value);

        protected IntCriterion()
        {
        }

        /// <summary>
        /// The params array goes straight to the composite, which keeps that reference, so later
        /// changes to an explicitly passed array change what the combined criterion tests.
        /// </summary>
        internal static IntCriterion And(params IntCriterion[] criteria)
        {
            return new IntAllMatch(criteria);
        }

        internal static IntCriterion Or(params IntCriterion[] criteria)
        {
            return new IntAnyMatch(criteria);
        }

        private class IntAllMatch : IntCriterion
        {
            private IntCriterion[] criteria;
            
            internal IntAllMatch(params IntCriterion[] criteria)
            {
                this.criteria = criteria;
            }
            
            /// <summary>
            /// Stops at the first failing member, so later members are not evaluated; an empty
            /// array gives true. A null array, or a null element once it is reached, throws
            /// NullReferenceException.
            /// </summary>
            internal override bool Matches(int value)
            {
                foreach (IntCriterion criterion in criteria)
                {
                    if (!criterion.Matches(value))
                        return false;
                }
                return true;
            }
        }

        private class IntAnyMatch : IntCriterion
        {
            private IntCriterion[] criteria;
            
            internal IntAnyMatch(params IntCriterion[] criteria)
            {
                this.criteria = criteria;
            }
            
            /// <summary>
            /// Returns at the first matching member; an empty array gives false.
            /// </summary>
            internal override bool Matches(int value)
            {
                foreach (IntCriterion criterion in criteria)
                {
                    if (criterion.Matches(value))
                        return true;
                }
                return false;
            }
        }
    }

    [System.Serializable]
    internal abstract class StringCriterion
    {
        internal abstract bool Matches(string value);

        protected StringCriterion()
        {
        }

        /// <summary>
        /// Keeps the caller's array reference, as the integer version does.
        /// </summary>
        internal static StringCriterion And(params StringCriterion[] criteria)
        {
            return new StringAllMatch(criteria);
        }

        internal static StringCriterion Or(params StringCriterion[] criteria)
        {
            return new StringAnyMatch(criteria);
        }

        private class StringAllMatch : StringCriterion
        {
            private StringCriterion[] criteria;
            
            internal StringAllMatch(params StringCriterion[] criteria)
            {
                this.criteria = criteria;
            }
            
            /// <summary>
            /// Stops at the first failing member; an empty array gives true.
            /// </summary>
            internal override bool Matches(string value)
            {
                foreach (StringCriterion criterion in criteria)
                {
                    if (!criterion.Matches(value))
                        return false;
                }
                return true;
            }
        }

        private class StringAnyMatch : StringCriterion
        {
            private StringCriterion[] criteria;
            
            internal StringAnyMatch(params StringCriterion[] criteria)
            {
                this.criteria = criteria;
            }
            
            /// <summary>
            /// Stops at the first matching member; an empty array gives false.
            /// </summary>
            internal override bool Matches(string value)
            {
                foreach (StringCriterion criterion in criteria)
                {
                    if (criterion.Matches(value))
                        return true;
                }
                return false;
            }
        }
    }
}
