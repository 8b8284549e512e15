// Stand-in for IXRIRIO.CommonTools2.CAnsiCFormatter: formats a value with a C printf format,
// %[flags][width][.precision][l]f/d/i/x/X/s/e/E/g/G; other text is kept.
using System;
using System.Globalization;
using System.Text.RegularExpressions;

namespace IXRIRIO.CommonTools2
{
    public class CAnsiCFormatter
    {
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        public static string formatString(string a_format, double a_value)
        {
            return Regex.Replace(a_format ?? "", @"%([-+ 0#]*)(\d*)(?:\.(\d*))?[hlL]*([fdixXseEgG%])", m => Format(m, a_value));
        }

        private static string Format(Match m, double v)
        {
            string flags = m.Groups[1].Value;
            char c = m.Groups[4].Value[0];
            if (c == '%') return "%";
            int prec = m.Groups[3].Success ? (m.Groups[3].Value == "" ? 0 : int.Parse(m.Groups[3].Value)) : 6;
            string s;
            switch (c)
            {
                case 'f': s = v.ToString("F" + prec, Inv); break;
                case 'e':
                case 'E': s = v.ToString("0." + new string('0', prec) + "e+00", Inv).Replace(".e", "e"); break;
                case 'g':
                case 'G': s = v.ToString("G" + Math.Max(prec, 1), Inv).Replace("E", "e"); break;
                case 'x': s = ((long)v).ToString("x"); break;
                case 'X': s = ((long)v).ToString("X"); break;
                case 's': s = v.ToString(Inv); break;
                default: s = ((long)v).ToString(Inv); break;
            }
            if (char.IsUpper(c)) s = s.ToUpperInvariant();
            if (!s.StartsWith("-") && "fdieEgG".IndexOf(c) >= 0)
                s = (flags.Contains("+") ? "+" : flags.Contains(" ") ? " " : "") + s;
            int width = m.Groups[2].Value == "" ? 0 : int.Parse(m.Groups[2].Value);
            if (s.Length >= width) return s;
            if (flags.Contains("-")) return s.PadRight(width);
            if (!flags.Contains("0") || c == 's') return s.PadLeft(width);
            int sign = s.Length > 0 && "+- ".IndexOf(s[0]) >= 0 ? 1 : 0;
            return s.Substring(0, sign) + new string('0', width - s.Length) + s.Substring(sign);
        }
    }
}
