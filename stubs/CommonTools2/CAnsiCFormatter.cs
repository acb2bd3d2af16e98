// Stand-in for the vendor CommonTools2 library (SAMSON.CommonTools2): only the members that the project's code uses.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace SAMSON.CommonTools2
{
    /// <summary>Formats a number with an ANSI C printf pattern such as "%6.2f".</summary>
    public static class CAnsiCFormatter
    {
        private static readonly Regex s_Conversion = new Regex(@"%([-+ 0#]*)(\d*)(?:\.(\d*))?([diuxXeEfFgG%])");

        /// <summary>Each conversion of the pattern shows the value; the other text stays as it is.</summary>
        public static string formatString(string aPattern, double aValue)
        {
            return s_Conversion.Replace(aPattern, m => Convert(m, aValue));
        }

        private static string Convert(Match m, double aValue)
        {
            string lFlags = m.Groups[1].Value;
            char lConv = m.Groups[4].Value[0];
            if (lConv == '%')
                return "%";
            int lPrecision = m.Groups[3].Success ? (m.Groups[3].Value.Length > 0 ? int.Parse(m.Groups[3].Value) : 0) : -1;
            string lText;
            switch (lConv)
            {
                case 'd': case 'i': case 'u':
                    lText = ((long)Math.Round(aValue)).ToString("D" + Math.Max(lPrecision, 1), CultureInfo.InvariantCulture);
                    break;
                case 'x': case 'X':
                    lText = ((long)Math.Round(aValue)).ToString(lConv + Math.Max(lPrecision, 1).ToString(), CultureInfo.InvariantCulture);
                    break;
                case 'e': case 'E':
                    lText = Exponential(aValue, lPrecision < 0 ? 6 : lPrecision, lConv);
                    break;
                case 'g': case 'G':
                    lText = General(aValue, lPrecision < 0 ? 6 : Math.Max(lPrecision, 1), lConv, lFlags.Contains("#"));
                    break;
                default:
                    lText = aValue.ToString("F" + (lPrecision < 0 ? 6 : lPrecision), CultureInfo.InvariantCulture);
                    break;
            }
            return Pad(lText, lFlags, m.Groups[2].Value.Length > 0 ? int.Parse(m.Groups[2].Value) : 0);
        }

        /// <summary>C style: at least two exponent digits, e.g. 1.5e+03.</summary>
        private static string Exponential(double aValue, int anDecimals, char aConv)
        {
            string lText = aValue.ToString(aConv.ToString() + anDecimals, CultureInfo.InvariantCulture);
            return Regex.Replace(lText, @"([eE][+-])0*(\d{2,})$", "$1$2");
        }

        /// <summary>%g: the shorter of %e and %f for that many significant digits, trailing zeros dropped.</summary>
        private static string General(double aValue, int anDigits, char aConv, bool abKeepZeros)
        {
            string lExp = Exponential(aValue, anDigits - 1, aConv == 'g' ? 'e' : 'E');
            int lExponent = int.Parse(lExp.Substring(lExp.IndexOfAny(new[] { 'e', 'E' }) + 1), CultureInfo.InvariantCulture);
            string lText = lExponent < -4 || lExponent >= anDigits ? lExp
                : aValue.ToString("F" + (anDigits - 1 - lExponent), CultureInfo.InvariantCulture);
            if (abKeepZeros || !lText.Contains("."))
                return lText;
            int lEnd = lText.IndexOfAny(new[] { 'e', 'E' });
            string lMantissa = lEnd < 0 ? lText : lText.Substring(0, lEnd);
            return lMantissa.TrimEnd('0').TrimEnd('.') + (lEnd < 0 ? "" : lText.Substring(lEnd));
        }

        private static string Pad(string aText, string aFlags, int anWidth)
        {
            bool lNegative = aText.StartsWith("-");
            string lSign = lNegative ? "-" : aFlags.Contains("+") ? "+" : aFlags.Contains(" ") ? " " : "";
            string lDigits = lNegative ? aText.Substring(1) : aText;
            int lFill = anWidth - lSign.Length - lDigits.Length;
            if (lFill <= 0)
                return lSign + lDigits;
            if (aFlags.Contains("-"))
                return lSign + lDigits + new string(' ', lFill);
            if (aFlags.Contains("0"))
                return lSign + new string('0', lFill) + lDigits;
            return new string(' ', lFill) + lSign + lDigits;
        }
    }
}
