Imports IKS.DTM.PrivateFunctions

Namespace HART7

    ''' <summary>
    ''' Texts of the HART engineering unit codes (common table of unit codes).
    ''' </summary>
    Public Class CUnits

        Private Const UNIT_NONE As String = "none"

        Private Shared ReadOnly m_Units As New Dictionary(Of Integer, String) From {
            {1, "inH2O"}, {2, "inHg"}, {3, "ftH2O"}, {4, "mmH2O"}, {5, "mmHg"}, {6, "psi"}, {7, "bar"}, {8, "mbar"},
            {9, "g/cm²"}, {10, "kg/cm²"}, {11, "Pa"}, {12, "kPa"}, {13, "torr"}, {14, "atm"}, {237, "MPa"},
            {15, "ft³/min"}, {16, "gal/min"}, {17, "l/min"}, {18, "ImpGal/min"}, {19, "m³/h"}, {22, "gal/s"},
            {24, "l/s"}, {26, "ft³/s"}, {27, "ft³/d"}, {28, "m³/s"}, {29, "m³/d"}, {30, "ImpGal/h"}, {31, "ImpGal/d"},
            {121, "Nm³/h"}, {122, "Nl/h"}, {123, "SCFM"}, {130, "ft³/h"}, {131, "m³/min"}, {136, "gal/h"}, {138, "l/h"},
            {20, "ft/s"}, {21, "m/s"}, {116, "ft/min"}, {120, "m/h"},
            {32, "°C"}, {33, "°F"}, {34, "°R"}, {35, "K"},
            {36, "mV"}, {37, "Ohm"}, {38, "Hz"}, {39, "mA"}, {57, "%"}, {58, "V"},
            {40, "gal"}, {41, "l"}, {42, "ImpGal"}, {43, "m³"}, {46, "bbl"}, {112, "ft³"}, {166, "Nm³"}, {167, "Nl"}, {168, "SCF"},
            {60, "g"}, {61, "kg"}, {62, "t"}, {63, "lb"}, {64, "STon"}, {65, "LTon"},
            {70, "g/s"}, {71, "g/min"}, {72, "g/h"}, {73, "kg/s"}, {74, "kg/min"}, {75, "kg/h"}, {76, "kg/d"},
            {77, "t/min"}, {78, "t/h"}, {79, "t/d"}, {80, "lb/s"}, {81, "lb/min"}, {82, "lb/h"}, {83, "lb/d"},
            {90, "SGU"}, {91, "g/cm³"}, {92, "kg/m³"}, {93, "lb/gal"}, {94, "lb/ft³"}, {95, "g/ml"}, {96, "kg/l"}, {97, "g/l"},
            {127, "kW"}, {129, "hp"}, {140, "Mcal/h"}, {141, "MJ/h"}, {142, "BTU/h"},
            {128, "kWh"}, {162, "Mcal"}, {164, "MJ"}, {165, "BTU"}}

        ''' <summary>
        ''' The text of a unit code; a code not in the table gives "none". The class (the device
        ''' variable's classification) does not change the text, the codes are unique.
        ''' </summary>
        Public Shared Function GetUnitText(ByVal a_UnitClass As Integer, ByVal a_UnitCode As Integer, ByVal a_env As IAppEnvironment) As String
            Dim text As String = Nothing
            If m_Units.TryGetValue(a_UnitCode, text) Then Return text
            Return UNIT_NONE
        End Function

    End Class

End Namespace
