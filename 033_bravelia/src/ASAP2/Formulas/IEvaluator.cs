/*
 * Contract for a mapping that turns one double into another.
 */
namespace bravelia.ASAP2.Formulas
{
    public interface IEvaluator
    {
        double eval(double x);
    }
}
