// Stand-in for the framework members the NE107 part (004) calls: JALDETO.Conversion.CUnitConversion (a unit
// conversion formula), and the framework namespaces DTM_LIB and NE107StatusHandling its files name in using lines.
using System;
using System.Data;
using System.Globalization;

namespace JALDETO.Conversion
{
    public class CUnitConversion
    {
        /// <summary>Evaluates a formula in which VALUE (or BASE) stands for the value, e.g. "VALUE*1.8+32".</summary>
        public static double CalculateFormula(double a_value, string a_formula)
        {
            string v = "(" + a_value.ToString("R", CultureInfo.InvariantCulture) + ")";
            return Convert.ToDouble(new DataTable().Compute(a_formula.Replace("VALUE", v).Replace("BASE", v), ""), CultureInfo.InvariantCulture);
        }
    }
}

namespace DTM_LIB
{
    internal static class NamespaceMarker { }
}

namespace NE107StatusHandling
{
    internal static class NamespaceMarker { }
}
