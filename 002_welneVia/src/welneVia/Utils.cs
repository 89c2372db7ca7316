/*
 * Static helpers for tolerance-based comparison of doubles, angle conversion, rounding to strings
 * and parsing checks. They also convert between Revit's internal feet and the display unit chosen
 * in Application.Unit.
 */
using System;
using Autodesk.Revit.UI;

namespace WelneVia
{
    class Utils
    {
        /// <summary>
        /// Default tolerance used by the two-argument IsEqual and by the comparisons built on it.
        /// </summary>
        public static double EPS = 0.001;
        public static double MIN = -100000;
        public static double MAX = 100000;

        public static double DEG2RAD(double x)
        {
            return System.Math.PI * x / 180;
        }

        public static double RAD2DEG(double x)
        {
            return 180 * x / System.Math.PI;
        }

        public static Boolean IsEqual(double d1, double d2, double eps)
        {
            // The comparison is strict: with eps 0.001, 1.0 and 1.0005 are equal, but 1.0 and
            // 1.002 are not.
            if (System.Math.Abs(System.Math.Abs(d1 - d2)) < eps)
                return true;
            else
                return false;
        }
        public static Boolean IsEqual(double d1, double d2)
        {
            return IsEqual(d1, d2, EPS);
        }

        public static bool IsGreaterOrEqual(double d1, double d2)
        {
            // d1 counts as greater or equal when it exceeds d2 or lies within EPS of it, so 0.9995
            // is greater or equal to 1.0.
            return (d1 > d2 || IsEqual(d1, d2, EPS));
        }

        public static bool IsLessOrEqual(double d1, double d2)
        {
            return (d1 < d2 || IsEqual(d1, d2, EPS));
        }

        public static double Distance(double d1, double d2)
        {
            return System.Math.Abs(d1 - d2);
        }

        public static string Round2String(double d)
        {
            // ToString uses the current culture, so the decimal mark may be a comma.
            return System.Math.Round(d, 2).ToString();
        }

        public static string Round2String3(double d)
        {
            return System.Math.Round(d, 3).ToString("0.000");
        }

        public static double Round2Double(double d)
        {
            return System.Math.Round(d, 2);
        }

        public static double Round2LowestInt(double d)
        {
            // Math.Round rounds to the nearest value with ties to even: 2.7 gives 3, 2.5 gives 2
            // and 3.5 gives 4.
            return System.Math.Round(d);
        }

        public static bool IsInteger(string str)
        {
            int iNum = 0;
            return (int.TryParse(str, out iNum));
        }

        public static bool IsDouble(string str)
        {
            double iNum = 0;
            // Parsing follows the current culture's number format.
            return (Double.TryParse(str, out iNum));
        }
        public static bool IsSomething(string str, string regexpr)
        {
            return System.Text.RegularExpressions.Regex.IsMatch(str, regexpr);
        }

        /// <summary>
        /// The input is in feet. "inch" multiplies it by 12 and "mm" by 304.8, and any other Unit
        /// value also falls back to mm, so 1 ft shows as "12 in" or "304.8 mm".
        /// </summary>
        public static string getUnit(double feetUnit)
        {
            if (Application.Unit == "feet")
            {

                return System.Math.Round(feetUnit, 4).ToString() + " ft";
            }
            else if (Application.Unit == "inch")
            {
                return System.Math.Round(feetUnit * 12, 4).ToString() +" in";
            }
            else if (Application.Unit == "mm")
            {
                return System.Math.Round(feetUnit * 304.8, 2).ToString() +" mm";
            }
            else
                return System.Math.Round(feetUnit * 304.8, 2).ToString() + " mm"; 
        }

        /// <summary>
        /// Reverses getUnit's conversion, so 609.6 mm or 24 in gives 2 ft; any unit other than feet
        /// or inch is treated as mm.
        /// </summary>
        public static double getFeet(double number)
        {
            if (Application.Unit == "feet")
            {
                return number;
            }
            else if (Application.Unit == "inch")
            {
                return number / 12;
            }
            else if (Application.Unit == "mm")
            {
                return number / 304.8;
            }
            else
                return number / 304.8;
        }
    }
}
