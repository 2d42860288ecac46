/*
 * Wraps a pair of evaluators as one conversion formula: the forward evaluator maps raw values to
 * physical ones, and the optional inverse maps them back. In the shown code, instances are built
 * by A2LFormulaDict.buildAssembly.
 */
using System;
using bravelia.Helpers;

namespace bravelia.ASAP2.Formulas
{
    public sealed class A2LFormula
    {
        readonly IEvaluator _evaluator;
        readonly IEvaluator _evaluatorInv;

        internal A2LFormula(IEvaluator evaluator, IEvaluator evaluatorInv)
        {
            _evaluator = evaluator;
            _evaluatorInv = evaluatorInv;
        }

        public double toPhysical(double rawValue) => _evaluator.eval(rawValue);

        /// <summary>
        /// Returns NaN when there is no inverse or the inverse yields NaN. For any non-IEEE-float
        /// type the result is rounded with Math.Round's default to-even rule, so 4.6 becomes 5 and
        /// 2.5 becomes 2.
        /// </summary>
        public double toRaw(DATA_TYPE dataType, double physValue)
        {
            double val = _evaluatorInv?.eval(physValue) ?? double.NaN;
            if (double.IsNaN(val))
                return double.NaN;
            else if (dataType != DATA_TYPE.FLOAT16_IEEE && dataType != DATA_TYPE.FLOAT32_IEEE && dataType != DATA_TYPE.FLOAT64_IEEE)
                return Math.Round(val); // ASAP seems to round values before converting
            return val;
        }

        /// <summary>
        /// With an inverse, the text also shows f(1) passed back through the inverse and rounded as
        /// ULONG.
        /// </summary>
        public override string ToString()
        {
            if (_evaluatorInv == null)
                return string.Format("f(1)={0}", toPhysical(1));
            else
                return string.Format("f(1)={0}, finv({1})={2}", toPhysical(1), toPhysical(1), toRaw(DATA_TYPE.ULONG, toPhysical(1)));

        }
    }
}
