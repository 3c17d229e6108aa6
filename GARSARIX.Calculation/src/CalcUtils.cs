/*
 * Converts units by fixed powers of ten, and compares, formats and parses doubles.
 */
using System;

namespace GARSARIX.Calculation
{
    public static class CalcUtils
    {
        public static double _KN_TO_N_(double x)
        {
            return x * 1000;
        }

        public static double _M_TO_MM_(double x)
        {
            return x * 1000;
        }

        public static double _MM_TO_M_(double x)
        {
            return x * 0.001;
        }

        public static double _MPA_TO_PA_(double x)
        {
            return x * 1000000;
        }

        public static double _N_TO_KN_(double x)
        {
            return x * 0.001;
        }

        public static double _PA_TO_MPA_(double x)
        {
            return x * 0.000001;
        }

        /// <summary>
        /// A mutable static tolerance, so changing it shifts both AreEqual and More at once.
        /// </summary>
        public static double DOUBLE_ZERO = 0.000001;

        public static bool AreEqual(double d1, double d2)
        {
            return Math.Abs(d1 - d2) < DOUBLE_ZERO;
        }

        public static string DoubleToStr(double value)
        {
            return String.Format("{0:0.00}", value);
        }

        public static bool More(double d1, double d2)
        {
            // True only when d1 exceeds d2 by more than the tolerance, so More(1.0000005, 1.0) is
            // false.
            return (d1 - d2) > DOUBLE_ZERO;
        }

        public static double StrToDouble(string s)
        {
            // A failed parse leaves value at 0, so bad input reads as zero; parsing uses the
            // current culture.
            double.TryParse(s, out double value);
            return value;
        }

    }
}
