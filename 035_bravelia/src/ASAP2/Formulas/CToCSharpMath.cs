using System;
using System.Collections.Generic;

namespace bravelia.ASAP2.Formulas
{
    /// <summary>
    /// Maps the C math functions an A2L FORMULA may use to their C# equivalents.
    /// </summary>
    internal static class CToCSharpMath
    {
        static readonly Dictionary<string, string> sFunctions = new Dictionary<string, string>(StringComparer.Ordinal)
        {
            { "abs", "Math.Abs" }, { "fabs", "Math.Abs" }, { "acos", "Math.Acos" }, { "asin", "Math.Asin" },
            { "atan", "Math.Atan" }, { "atan2", "Math.Atan2" }, { "ceil", "Math.Ceiling" }, { "cos", "Math.Cos" },
            { "cosh", "Math.Cosh" }, { "exp", "Math.Exp" }, { "floor", "Math.Floor" }, { "log", "Math.Log" },
            { "log10", "Math.Log10" }, { "pow", "Math.Pow" }, { "sin", "Math.Sin" }, { "sinh", "Math.Sinh" },
            { "sqrt", "Math.Sqrt" }, { "tan", "Math.Tan" }, { "tanh", "Math.Tanh" },
        };

        /// <summary>
        /// The C# function for a C math function name, null for any other name.
        /// </summary>
        internal static string getFunction(string name)
            => name != null && sFunctions.TryGetValue(name, out var f) ? f : null;
    }
}
