/*
 * Turns short range expressions into tests on a single double and combines tests with all-of and
 * any-of logic. Parse reads one expression and returns one of the filter predicates, while And and
 * Or wrap any number of predicates in private composites whose Test walks the array in order.
 * Predicates hold no shared state, so they can be nested freely, for example Or(And(a, b), c).
 */
using System;

namespace CenterSpace.NMath.Stats
{
    #region OD to bool
    [Serializable]
    internal abstract class DoublePredicate
    {
        internal abstract bool Test(double x);
        protected DoublePredicate() { }
        /// <summary>
        /// Prefixes are checked longest first: "&gt;=5" also starts with "&gt;", so testing "&gt;"
        /// first would leave "=5" to Double.Parse and fail. Text with no prefix and no dash, such
        /// as "7", means equal to 7. Otherwise the text splits at its first dash, so "1-5" gives a
        /// Between with bounds 1 and 5. Double.Parse uses the current culture's number format.
        /// </summary>
        internal static DoublePredicate Parse(String expression)
        {
            try
            {
                if (expression.StartsWith(">="))
                    return(new App.Numerics.Filters.GreaterThanOrEqual(Double.Parse(expression.Substring(2))));
                if (expression.StartsWith("<="))
                    return(new App.Numerics.Filters.LessThanOrEqual(Double.Parse(expression.Substring(2))));
                if (expression.StartsWith(">"))
                    return(new App.Numerics.Filters.GreaterThan(Double.Parse(expression.Substring(1))));
                if (expression.StartsWith("<"))
                    return(new App.Numerics.Filters.LessThan(Double.Parse(expression.Substring(1))));
                if (expression.StartsWith("="))
                    return(new App.Numerics.Filters.Equal(Double.Parse(expression.Substring(1))));
                var dashIndex = expression.IndexOf("-");
                if (dashIndex < 0)
                    return(new App.Numerics.Filters.Equal(Double.Parse(expression)));
                var lower = expression.Substring(0,dashIndex);
                var upper = expression.Substring(dashIndex+1);
                return(new App.Numerics.Filters.Between(Double.Parse(lower), Double.Parse(upper), App.Numerics.Filters.RangeKind.Closed));
            }
            catch (Exception)
            {
                // Any failure, including a null expression or a number that will not parse, is
                // replaced by this one generic exception, and the original error is not kept.
                throw(new Exception("Invalid range expression."));
            }
        }
        internal static DoublePredicate And(params DoublePredicate[] predicates)
        {
            return (new AllPredicate(predicates));
        }
        internal static DoublePredicate Or( params DoublePredicate[] predicates)
        {
            return(new AnyPredicate(predicates));
        }
        private class AllPredicate : DoublePredicate
        {
            private DoublePredicate[] predicates;
            /// <summary>
            /// The params array is stored as given, not copied, so later writes to an array the
            /// caller passed in change how this predicate tests.
            /// </summary>
            internal AllPredicate( params DoublePredicate[] predicates)
            {
                this.predicates= predicates;
            }
            /// <summary>
            /// Stops at the first predicate that fails; an empty array passes every value.
            /// </summary>
            internal override bool Test( double x)
            {
                foreach (var predicate in predicates)
                    if (!predicate.Test(x))
                        return false;
                return true;
            }
        }

        private class AnyPredicate : DoublePredicate
        {
            private DoublePredicate[] predicates;
            internal AnyPredicate(params DoublePredicate[] predicates)
            {
                
                this.predicates = predicates;
            }
            internal override bool Test(
                double x)
            {
                // Stops at the first predicate that passes; an empty array rejects every value.
                foreach (var predicate in predicates)
                    if (predicate.Test(x))
                        return true;
                return false;
            }
        }
    }
    #endregion
}
