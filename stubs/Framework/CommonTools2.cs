// Stand-in for IXRIRIO.CommonTools2: formats a number with a C printf-style edit format such as "%1.2lf".
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace IXRIRIO.CommonTools2
{
    public class CAnsiCFormatter
    {
        private static readonly Regex Spec = new Regex(@"%([-+ 0#]*)(\d*)(?:\.(\d+))?(?:hh|h|ll|l|L)?([diufFeEgGxX])");

        /// <summary>Each conversion in the format takes the value; "%%" is a percent sign; other text stays.</summary>
        public static string formatString(string a_format, double a_value)
        {
            string result = Spec.Replace((a_format ?? "").Replace("%%", "\u0001"), m => Convert(m, a_value));
            return result.Replace("\u0001", "%");
        }

        private static string Convert(Match m, double v)
        {
            // The '#' flag is matched but never used, unlike C printf, where it selects the
            // alternate form, such as a 0x prefix for %x or a decimal point kept for %.0f.
            string flags = m.Groups[1].Value, conv = m.Groups[4].Value;
            int width = m.Groups[2].Value == "" ? 0 : int.Parse(m.Groups[2].Value);
            int prec = m.Groups[3].Value == "" ? 6 : int.Parse(m.Groups[3].Value);
            CultureInfo ci = CultureInfo.InvariantCulture;
            string s;
            switch (conv)
            {
                case "d": case "i": case "u": s = ((long)Math.Round(v)).ToString(ci); break;
                case "x": s = ((long)Math.Round(v)).ToString("x", ci); break;
                case "X": s = ((long)Math.Round(v)).ToString("X", ci); break;
                case "e": case "E": s = v.ToString((conv == "e" ? "0." + new string('0', prec) + "e+00" : "0." + new string('0', prec) + "E+00").Replace(".e", "e").Replace(".E", "E"), ci); break;
                case "g": case "G": s = v.ToString("G" + Math.Max(prec, 1), ci); break;
                default: s = v.ToString("F" + prec, ci); break;
            }
            if (flags.Contains("+") && v >= 0) s = "+" + s;
            else if (flags.Contains(" ") && v >= 0) s = " " + s;
            if (s.Length < width)
                s = flags.Contains("-") ? s.PadRight(width) : flags.Contains("0") ? Pad0(s, width) : s.PadLeft(width);
            return s;
        }

        private static string Pad0(string s, int width)
        {
            int sign = s.Length > 0 && "+- ".IndexOf(s[0]) >= 0 ? 1 : 0;
            return s.Substring(0, sign) + s.Substring(sign).PadLeft(width - sign, '0');
        }
    }
}
