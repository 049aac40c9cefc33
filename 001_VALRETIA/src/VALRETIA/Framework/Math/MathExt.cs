/*
 * Tells whether two doubles differ by at most the tolerance, the limit included.
 */
namespace VALRETIA.Framework.Math
{
    public static class MathExt
    {
        public static bool EqualWithTolerance(double value1, double value2, double tolerance)
        {
            return System.Math.Abs(value1 - value2) <= tolerance;
        }
    }
}
