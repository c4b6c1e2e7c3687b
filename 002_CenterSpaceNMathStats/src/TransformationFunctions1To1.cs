/*
 * Defines numeric functions of one value, two values and an array, and a library of concrete ones.
 * A unary function both evaluates a number and describes itself by wrapping an expression string,
 * so a chain can be shown as text as well as run. Compose chains unary functions left to right,
 * sending both the number and the description through each function in turn. FunctionLibrary only
 * groups the concrete classes by arity; each instance keeps at most one constant, fixed when it is
 * built, and nothing is shared between instances.
 */
using System;
using CenterSpace.NMath.Stats;
namespace CenterSpace.NMath.Stats
{
    //内部UnaryFunction类定义和实现
    #region 1
    [Serializable]
    internal abstract class UnaryFunction
    {
        internal abstract double Evaluate(double x);
        /// <summary>
        /// Wraps the incoming expression text in this function's notation, e.g. Abs turns "x" into
        /// "Abs(x)".
        /// </summary>
        internal abstract string Describe(string expression);
        protected UnaryFunction() { }
       
        /// <summary>
        /// Functions run in array order: Compose(new Square(), new Add(1)) evaluates 3 to 9 and
        /// then to 10, and describes "x" as "x^2+1".
        /// </summary>
        internal static UnaryFunction Compose( params UnaryFunction[] functions)
        {
            return new Composite(functions);
        }
        private class Composite : UnaryFunction
        {
            private UnaryFunction[] functions;
            internal Composite(params UnaryFunction[] functions)
            {
                this.functions = functions;
            }
            internal override double Evaluate(double x)
            {
                // Each output becomes the next input; an empty array returns x unchanged, and a
                // NaN at any step carries through to the end.
                var result = x;
                foreach (var function in functions)
                    result = function.Evaluate(result);
                return result;
            }
            internal override string Describe(string expression)
            {
                // Follows the same order as Evaluate but adds no parentheses of its own, so
                // grouping comes only from each function's text: Add(1) followed by Square is
                // described as "x+1^2".
                string result = expression;
                foreach (var function in functions)
                    result = function.Describe(result);
                return result;
            }
        }
    }
    #endregion
    #region 2
    [Serializable]
    internal abstract class BinaryFunction
    {
        /// <summary>
        /// Two-argument functions have no Describe, so they cannot be shown as text the way unary
        /// chains can.
        /// </summary>
        internal abstract double Evaluate( double x, double y);
        protected BinaryFunction() { }
    }
    #endregion
    #region n
    [Serializable]
    internal abstract class VectorFunction
    {
        /// <summary>
        /// Reduces a whole array to one number; Name is a fixed label and does not depend on the
        /// input.
        /// </summary>
        internal abstract double Evaluate(double[] values);
        internal abstract string Name { get; }
        protected VectorFunction() { }
    }
    #endregion
}
namespace App.Numerics //扩展类，提供方便的算子定义
{
    /// <summary>
    /// Holds no state of its own; the nested classes are the functions, and each is built and used
    /// on its own.
    /// </summary>
    internal class FunctionLibrary
    {
        public FunctionLibrary() { }
        #region 1T1
        [Serializable]
        internal class Unchanged : UnaryFunction
        {
            public Unchanged() { }
            /// <summary>
            /// The identity function, for a slot in a chain that must leave both the value and its
            /// text unchanged.
            /// </summary>
            internal override double Evaluate( double x)
            {
                return x;
            }
            internal override string Describe( string expression)
            {
                return expression;
            }
        }
        [Serializable]
        internal class Negative : UnaryFunction
        {
            public Negative() { }
            internal override double Evaluate(
                double x)
            {
                return -1 * x;
            }
            internal override string Describe(
                string expression)
            {
                return "-" + expression;
            }
        }
        [Serializable]
        internal class Abs : UnaryFunction
        {
            public Abs() { }
            internal override double Evaluate(
                double x)
            {
                return Math.Abs(x);
            }
            internal override string Describe(
                string expression)
            {
                return "Abs(" + expression + ")";
            }
        }
        [Serializable]
        internal class Square : UnaryFunction
        {
            public Square() { }
            internal override double Evaluate(double x)
            {
                // Overflows to infinity once |x| exceeds about 1.34e154.
                return x* x;
            }
            internal override string Describe(string expression)
            {
                return expression + "^2";
            }
        }
        [Serializable]
        internal class Cubic : UnaryFunction
        {
            public Cubic() { }
            internal override double Evaluate(double x)
            {
                return x*x*x;
            }
            internal override string Describe(string expression)
            {
                return expression + "^3";
            }
        }
        [Serializable]
        internal class Sqrt : UnaryFunction
        {
            public Sqrt() { }
            internal override double Evaluate(double x)
            {
                // Math.Sqrt returns NaN for a negative input.
                return Math.Sqrt(x);
            }
            /// <summary>
            /// Sqrt and Log are the only unary functions here that override ToString; Log's
            /// Describe builds its text from it.
            /// </summary>
            public override string ToString()
            {
                return "Sqrt";
            }
            internal override string Describe(string expression)
            {
                return "Sqrt(" + expression + ")";
            }
        }
        [Serializable]
        internal class Log : UnaryFunction
        {
            double logBase = -1; // negative means e is base
            internal Log() { }
            /// <summary>
            /// Any base of zero or more goes to Math.Log(x, base), so Log(10) maps 100 to 2; a base
            /// of 1 gives NaN.
            /// </summary>
            internal Log(double logBase) { this.logBase = logBase; }
            internal override double Evaluate(double x)
            {
                // Math.Log returns negative infinity at 0 and NaN for negative x, with any base.
                if (logBase < 0)
                    return Math.Log(x);
                else
                    return Math.Log(x, logBase);
            }
            /// <summary>
            /// The base is written directly after the name, so Log(2.5) shows as "Log2.5" and
            /// describes "x" as "Log2.5(x)".
            /// </summary>
            public override string ToString()
            {
                if (logBase < 0)
                    return "Log";
                else
                    return "Log" + logBase;
            }
            internal override string Describe(string expression)
            {
                return ToString() + "(" + expression + ")";
            }
        }
        [Serializable]
        internal class Pow : UnaryFunction
        {
            double power;
            internal Pow(double power) { this.power = power; }
            internal override double Evaluate(double x)
            {
                // Math.Pow gives NaN for a negative x raised to a non-integer power, e.g. Pow(0.5)
                // at -4.
                return Math.Pow(x, power);
            }
            internal override string Describe(string expression)
            {
                return expression + "^" + power;
            }
        }
        [Serializable]
        internal class Exp : UnaryFunction
        {
            public Exp() { }
            internal override double Evaluate(
                double x)
            {
                return Math.Exp(x);
            }
            internal override string Describe(
                string expression)
            {
                return "Exp(" + expression + ")";
            }
        }
        [Serializable]
        internal class Subtract : UnaryFunction
        {
            double minus;
            internal Subtract(double value) { minus = value; }
            internal override double Evaluate(double x)
            {
                // Subtracts the constant from x; SubtractBy below reverses the order.
                return x - minus;
            }
            internal override string Describe(
                string expression)
            {
                return expression + "-" + minus;
            }
        }
        [Serializable]
        internal class SubtractBy : UnaryFunction
        {
            double minusBy;
            internal SubtractBy(double value) { minusBy = value; }
            internal override double Evaluate(double x)
            {
                // The constant comes first: SubtractBy(10) maps 3 to 7 and describes "x" as
                // "10-x".
                return minusBy - x;
            }
            internal override string Describe(
                string expression)
            {
                return minusBy + "-" + expression;
            }
        }
        [Serializable]
        internal class Add : UnaryFunction
        {
            double add;
            internal Add(double value) { add = value; }
            internal override double Evaluate(double x)
            {
                return add + x;
            }
            internal override string Describe(
                string expression)
            {
                // The text puts the constant after the expression, e.g. "x+2", even though the sum
                // is computed as add + x.
                return expression + "+" + add;
            }
        }
        [Serializable]
        internal class DevidedBy : UnaryFunction
        {
            double devidedBy;
            internal DevidedBy(double value) { devidedBy = value; }
            internal override double Evaluate(double x)
            {
                // Divides the constant by x, not x by the constant: DevidedBy(6) maps 3 to 2. At x
                // = 0 the result is infinity, or NaN when the constant is also 0.
                return devidedBy / x;
            }
            internal override string Describe(
                string expression)
            {
                return devidedBy + "/" + expression;
            }
        }
        #endregion
        #region 2T1
        [Serializable]
        internal class Sum2 : BinaryFunction
        {
            public Sum2() { }
            internal override double Evaluate(
                double x, double y)
            {
                return x + y;
            }
        }
        [Serializable]
        internal class Min2 : BinaryFunction
        {
            public Min2() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Math.Min and Math.Max return NaN when either argument is NaN.
                return Math.Min(x, y);
            }
        }
        [Serializable]
        internal class Max2 : BinaryFunction
        {
            public Max2() { }
            internal override double Evaluate(
                double x, double y)
            {
                return Math.Max(x, y);
            }
        }
        [Serializable]
        internal class Difference2 : BinaryFunction
        {
            public Difference2() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Order matters: Evaluate(5, 3) is 2, while Evaluate(3, 5) is -2.
                return x - y;
            }
        }
        [Serializable]
        internal class Product2 : BinaryFunction
        {
            public Product2() { }
            internal override double Evaluate(
                double x, double y)
            {
                return x * y;
            }
        }
        [Serializable]
        internal class Division2 : BinaryFunction
        {
            public Division2() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Floating-point division, so y = 0 gives infinity or NaN instead of an exception.
                return x / y;
            }
        }
        [Serializable]
        internal class DifferenceSquare : BinaryFunction
        {
            public DifferenceSquare() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Squared gap between the two values, always zero or more: (5, 3) gives 4.
                return (x - y)
                    * (x - y);
            }
        }
        [Serializable]
        internal class DifferenceAbs : BinaryFunction
        {
            public DifferenceAbs() { }
            internal override double Evaluate(
                double x, double y)
            {
                return Math.Abs(x - y);
            }
        }
        [Serializable]
        internal class ProductSqrt : BinaryFunction
        {
            public ProductSqrt() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Square root of the product: (2, 8) gives 4. When exactly one argument is
                // negative, the product is negative and the result is NaN.
                return Math.Sqrt(x * y);
            }
        }
        [Serializable]
        internal class XSquare : BinaryFunction
        {
            public XSquare() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Squared gap divided by the sum: (5, 3) gives 4 / 8 = 0.5. A zero sum, which
                // includes x = y = 0, returns 0 instead of dividing by zero. When the sum is
                // negative, the result is negative.
                if (x + y==0)
                    return 0.0;
                else
                    return (x - y)
                        * (x - y)
                        / (x + y);
            }
        }
        [Serializable]
        internal class BothGTZero : BinaryFunction
        {
            public BothGTZero() { }
            internal override double Evaluate(
                double x, double y)
            {
                // Returns 1 only when both values are strictly positive. Zero, a negative value or
                // NaN in either argument gives 0.
                return x > 0 && y > 0 ? 1 : 0;
            }
        }
        #endregion
        #region n
        [Serializable]
        internal class Sum : VectorFunction
        {
            public Sum() { }
            internal override double Evaluate(double[] values)
            {
                var sum = 0.0;
                // An empty array sums to 0.
                for (var i = 0; i < values.Length; ++i)
                    sum += values[i];
                return sum;
            }
            internal override string Name
            {
                get { return "Sum"; }
            }
        }
        [Serializable]
        internal class Mean : VectorFunction
        {
            public Mean() { }
            internal override double Evaluate(double[] values)
            {
                // Mean and SD delegate to the shared DoubleArrays helpers instead of looping here.
                return DoubleArrays.Mean(values);
            }
            internal override string Name
            {
                get { return "Mean"; }
            }
        }
        [Serializable]
        internal class Variance : VectorFunction
        {
            public Variance() { }
            internal override double Evaluate(double[] values)
            {
                // Sample variance, dividing the squared deviations by n - 1: for {1, 2, 3} the
                // mean is 2, the squares add to 2, and 2 / 2 = 1.
                var mean = DoubleArrays.Mean(values);
                var sum = 0.0;
                var count=0;
                for (var i = 0; i < values.Length; ++i)
                {
                    sum+=(mean-values[i])
                        *(mean - values[i]);
                    // count always ends equal to values.Length, so one value makes the divisor 0.
                    ++count;
                }
                return sum/(count-1);
            }
            internal override string Name
            {
                get { return "Variance"; }
            }
        }
        [Serializable]
        internal class SD : VectorFunction
        {
            public SD() { }
            internal override double Evaluate(double[] values)
            {
                // Computed by DoubleArrays on its own and not derived from the Variance class
                // above.
                return DoubleArrays.StandardDeviation(values);
            }
            internal override string Name
            {
                get { return "SD"; }
            }
        }
        #endregion
    }
}
