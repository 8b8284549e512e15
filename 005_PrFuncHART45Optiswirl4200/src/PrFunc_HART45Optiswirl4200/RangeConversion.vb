' Converts the fixed limits of a device variable, given in its basic unit, into a "min..max" range
' string in the unit currently selected for that variable. DoRangeConversion reads the variable
' ident and the range decision from the first two arguments and finds the "StartMark
' RangeValueDefinitions" marker in the argument list. It picks that variable's min and max strings
' at fixed offsets after the marker. For flow, total, power, energy, temperature, pressure and
' density variables it also locates the unit-conversion block after the matching start mark and
' hands everything to ConversionOfFixRange, which converts each finite limit through
' CUnitConversionFactorOffset.DoSetUnitFromBasic. Enthalpy, heat capacity, Reynolds number,
' frequency and velocity limits are joined unconverted, and unknown idents get an unbounded range.
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.Conversion

Namespace PrFunc_HART45Optiswirl4200
    ''' <summary>
    ''' Both functions are Shared and the class holds only constants, so calls share no state and
    ''' need no set-up order.
    ''' </summary>
    <CLSCompliant(False)> Public Class RangeConversion

#Region " Constants "

        'Index
        Const DEVICE_VARIABLE_ARGUMENT_INDEX As Integer = 0          'Index of the argument of parameter "Device Variable"
        ''' <summary>
        ''' ConversionOfFixRange compares this argument's value with "UpperRange" and "LowerRange".
        ''' Any other value leaves both limits as supplied.
        ''' </summary>
        Const RANGE_DESCISION_INDEX As Integer = 1                   'Index of the range descision

        'Unit conversion
        Const UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT As Integer = 9   'Length for the DoTypeConversion each unit(Used by fix Unit)

        'Volume Flow
        Const VOLUME_FLOW_MIN_INDEX As Integer = 1
        Const VOLUME_FLOW_MAX_INDEX As Integer = 2
        'Norm Volume Flow
        Const NORM_VOLUME_FLOW_MIN_INDEX As Integer = 3
        Const NORM_VOLUME_FLOW_MAX_INDEX As Integer = 4
        'Mass Flow
        Const MASS_FLOW_MIN_INDEX As Integer = 5
        Const MASS_FLOW_MAX_INDEX As Integer = 6

        'Gross Power
        Const GROSS_POWER_MIN_INDEX As Integer = 7
        Const GROSS_POWER_MAX_INDEX As Integer = 8

        'Gross Energy
        Const GROSS_ENERGY_MIN_INDEX As Integer = 9
        Const GROSS_ENERGY_MAX_INDEX As Integer = 10

        'Net Power
        Const NET_POWER_MIN_INDEX As Integer = 11
        Const NET_POWER_MAX_INDEX As Integer = 12

        'Net Energy
        Const NET_ENERGY_MIN_INDEX As Integer = 13
        Const NET_ENERGY_MAX_INDEX As Integer = 14

        'Volume
        Const VOLUME_MIN_INDEX As Integer = 15
        Const VOLUME_MAX_INDEX As Integer = 16

        'NormVolume
        Const NORM_VOLUME_MIN_INDEX As Integer = 17
        Const NORM_VOLUME_MAX_INDEX As Integer = 18

        'Mass
        Const MASS_MIN_INDEX As Integer = 19
        Const MASS_MAX_INDEX As Integer = 20

        'FAD
        Const FAD_MIN_INDEX As Integer = 21
        Const FAD_MAX_INDEX As Integer = 22
        'Temperature1
        Const TEMPERATURE1_MIN_INDEX As Integer = 23
        Const TEMPERATURE1_MAX_INDEX As Integer = 24
        'Temperature2
        Const TEMPERATURE2_MIN_INDEX As Integer = 25
        Const TEMPERATURE2_MAX_INDEX As Integer = 26
        'Pressure
        Const PRESSURE_MIN_INDEX As Integer = 27
        Const PRESSURE_MAX_INDEX As Integer = 28
        'Density
        Const DENSITY_MIN_INDEX As Integer = 29
        Const DENSITY_MAX_INDEX As Integer = 30

        'Enthalpy
        Const ENTHALPY_MIN_INDEX As Integer = 31
        Const ENTHALPY_MAX_INDEX As Integer = 32

        'Heat Capacity
        Const HEAT_CAPACITY_MIN_INDEX As Integer = 33
        Const HEAT_CAPACITY_MAX_INDEX As Integer = 34

        'ReynoldsNumber
        Const REYNOLDS_NUMBER_MIN_INDEX As Integer = 35
        Const REYNOLDS_NUMBER_MAX_INDEX As Integer = 36

        'Frequency
        Const FREQUENCY_MIN_INDEX As Integer = 37
        Const FREQUENCY_MAX_INDEX As Integer = 38

        'VELOCITY
        Const VELOCITY_MIN_INDEX As Integer = 39
        Const VELOCITY_MAX_INDEX As Integer = 40

        'Temperature_Extern
        Const TEMPERATURE_EXTERN_MIN_INDEX As Integer = 43
        Const TEMPERATURE_EXTERN_MAX_INDEX As Integer = 44

        'Pressure_Extern
        Const PRESSURE_EXTERN_MIN_INDEX As Integer = 41
        Const PRESSURE_EXTERN_MAX_INDEX As Integer = 42

        ''' <summary>
        ''' These marks are argument values searched for with SimpleHelpFunctions.ArgIndex, and the
        ''' unit block starts one argument after the mark. Several variables share a mark: both
        ''' powers use the power block, both energies the energy block, temperature 1, temperature 2
        ''' and the external temperature the temperature block, and FAD the volume flow block.
        ''' </summary>
        Const START_MARK_VOLUME_FLOW As String = "StartMark VolumeFlow"
        Const START_MARK_NORM_VOLUME_FLOW As String = "StartMark NormVolumeFlow"
        Const START_MARK_MASS_FLOW As String = "StartMark MassFlow"
        Const START_MARK_POWER As String = "StartMark Power"
        Const START_MARK_VOLUME As String = "StartMark Volume"
        Const START_MARK_NORM_VOLUME As String = "StartMark NormVolume"
        Const START_MARK_MASS As String = "StartMark Mass"
        Const START_MARK_ENERGY As String = "StartMark Energy"
        Const START_MARK_PRESSURE As String = "StartMark Pressure"
        Const START_MARK_TEMPERATURE As String = "StartMark Temperature"
        Const START_MARK_DENSITY As String = "StartMark Density"

#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Builds the nine-argument unit block and returns "" if either limit is "NaN". It then
        ''' applies the range decision, converts each limit from basic unit unless it is an infinity
        ''' marker, and joins the two results with "..".
        ''' </summary>
        Private Shared Function ConversionOfFixRange(ByVal a_args() As IFunctionArgument, _
                                                 ByVal a_env As IAppEnvironment, _
                                                 ByVal a_StartIndexOfTheDeviceVariableUnitConversion As Integer, _
                                                 ByVal a_Conversion_Argument_Length As Integer, _
                                                 ByVal a_MinValueInBasicUnit As String, _
                                                 ByVal a_MaxValueInBasicUnit As String, _
                                                 ByVal RangeDescision As String) As String
            Dim RangeMax As String                                                       'The maximum point of a range
            Dim RangeMin As String                                                       'The minimum point of a range
            Dim Range As String

            'Cope with the OnScreenFormat Range of a variable
            Dim a_Conversion_Argument(a_Conversion_Argument_Length - 1) As IFunctionArgument
            Dim i As Integer                                                              'Index of the argument array used for unit conversion
            Dim n As Integer                                                              'Index of the variable

            i = 0
            ' Copies a_args(start) through a_args(start + length - 1) into positions 0 onward. The
            ' start mark must therefore have at least that many arguments after it, or the read
            ' runs past the end of a_args.
            For n = a_StartIndexOfTheDeviceVariableUnitConversion To a_StartIndexOfTheDeviceVariableUnitConversion + a_Conversion_Argument_Length - 1
                a_Conversion_Argument(i) = a_args(n)
                i += 1
            Next

            'No range if one of the limits is not defined
            If a_MinValueInBasicUnit = "NaN" Or a_MaxValueInBasicUnit = "NaN" Then

                Return ""

            End If

            ' The forced "0" goes through the same parsing and unit conversion below as any other
            ' min value; it is not kept as a literal.
            If (RangeDescision = "UpperRange") Then                                       'Write only the range of the uper range
                a_MinValueInBasicUnit = "0"                                             '"0" represents the most minimum of each variables
            End If
            ' The forced "INF" hits the literal branch below, so the max is never converted and
            ' the result ends in "..INF".
            If (RangeDescision = "LowerRange") Then                                       'Write only the range of the lower range
                a_MaxValueInBasicUnit = "INF"                                           '"INF" represents the most maximum of each varaible
            End If

            'If the Min value of the fix range is "-INF"
            If a_MinValueInBasicUnit = "-INF" Then
                RangeMin = "-INF"
            Else
                Dim c_MinValueInBasicUnit As Double

                'MinValueInBasicUnit
                Try
                    ' Both "." and "," are turned into the current culture's decimal separator, so
                    ' "1.5" and "1,5" parse alike. A value with a group separator, such as
                    ' "1,000.5", ends up with two decimal separators and fails to parse, which
                    ' raises the exception below.
                    a_MinValueInBasicUnit = a_MinValueInBasicUnit.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    a_MinValueInBasicUnit = a_MinValueInBasicUnit.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

                    c_MinValueInBasicUnit = Convert.ToDouble(a_MinValueInBasicUnit)
                Catch ex As Exception
                    Throw New Exception("ConversionOfFixRange: The Minimum Value in Basic Unit: " & a_MinValueInBasicUnit & " can not be converted to double.")
                End Try

                'Convert the minimum value in basic unit to the work unit and get the minimum range
                RangeMin = CUnitConversionFactorOffset.DoSetUnitFromBasic(a_Conversion_Argument, a_env, c_MinValueInBasicUnit).ToString()
                ' Restores "." as the decimal mark so the range string is the same in every
                ' culture, e.g. "12,5" becomes "12.5".
                RangeMin = RangeMin.Replace(",", ".")
            End If

            'If the Max value of the fix range is "INF"
            If a_MaxValueInBasicUnit = "INF" Then
                RangeMax = "INF"
            Else
                Dim d_MaxValueInBasicUnit As Double

                ' MaxValueInBasicUnit
                Try
                    ' Same separator normalisation as for the min value, with the same failure on
                    ' values containing group separators.
                    a_MaxValueInBasicUnit = a_MaxValueInBasicUnit.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                    a_MaxValueInBasicUnit = a_MaxValueInBasicUnit.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

                    d_MaxValueInBasicUnit = Convert.ToDouble(a_MaxValueInBasicUnit)
                Catch ex As Exception
                    Throw New Exception("ConversionOfFixRange: The Maximum Value in Basic Unit: " & a_MaxValueInBasicUnit & " can not be converted to double.")
                End Try

                'Convert the maximum value in basic unit to the work unit and get the maximum range
                RangeMax = CUnitConversionFactorOffset.DoSetUnitFromBasic(a_Conversion_Argument, a_env, d_MaxValueInBasicUnit).ToString()
                ' Makes the max culture-independent in the same way as the min.
                RangeMax = RangeMax.Replace(",", ".")
            End If
            'return as a string "min..max"
            Range = RangeMin & ".." & RangeMax

            'return the range value
            Return Range

        End Function

#End Region

#Region " Shared Functions "

        ''' <summary>
        ''' Entry point. It expects argument 0 to hold the device variable ident, argument 1 the
        ''' range decision, a "StartMark RangeValueDefinitions" marker followed by at least 44 limit
        ''' values, and the start-marked unit blocks the matching case needs.
        ''' </summary>
        Public Shared Function DoRangeConversion(ByVal a_args() As IFunctionArgument, _
                                                 ByVal a_env As IAppEnvironment) As String

            Dim RangeConversionResult As String
            Dim nRangeDescisionIndex As Integer

            'Obtain the ident string of the device variable and the unit ident string
            Dim strDeviceVariableIdent As String = a_args(DEVICE_VARIABLE_ARGUMENT_INDEX).Value
            Dim strRangeDescision As String = a_args(RANGE_DESCISION_INDEX).Value

            ' Every min/max lookup below adds a constant offset to this position, so all limit
            ' values must stay in the order of the constants.
            nRangeDescisionIndex = SimpleHelpFunctions.ArgIndex(a_args, "StartMark RangeValueDefinitions")

            ' Each case selects a unit block and a pair of limit offsets; the cases differ only in
            ' those choices or in skipping conversion.
            Select Case strDeviceVariableIdent
                Case "DDM_DV_QV_VolumeFlow"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheVoluneFlowVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME_FLOW) + 1
                    ' With the marker at index 50, this passes a_args(51) and a_args(52) as the
                    ' volume flow limits and the nine arguments after "StartMark VolumeFlow" as
                    ' the unit block.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheVoluneFlowVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + VOLUME_FLOW_MIN_INDEX).Value, a_args(nRangeDescisionIndex + VOLUME_FLOW_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_QN_NormVolumeFlow"
                    Dim nStartOfTheNormVolumeFlowVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_NORM_VOLUME_FLOW) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheNormVolumeFlowVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + NORM_VOLUME_FLOW_MIN_INDEX).Value, a_args(nRangeDescisionIndex + NORM_VOLUME_FLOW_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_QM_FILTERED_MassFlow"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheMassFlowVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS_FLOW) + 1
                    ' The operands of the min index are written in reverse order, but the sum is
                    ' the same marker + 5.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheMassFlowVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(MASS_FLOW_MIN_INDEX + nRangeDescisionIndex).Value, a_args(nRangeDescisionIndex + MASS_FLOW_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult


                Case "DDM_DV_POW_GROSS_GrossPower"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheGrossPowerVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_POWER) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheGrossPowerVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, _
                                                                 a_args(nRangeDescisionIndex + GROSS_POWER_MIN_INDEX).Value, a_args(nRangeDescisionIndex + GROSS_POWER_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_ETOT_GROSS_GrossEnergy"
                    ' Gross energy and net energy share the energy unit block, with offsets 9/10
                    ' here and 13/14 for net energy.
                    Dim nStartOfTheEnergyVariableArgEnergy As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_ENERGY) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheEnergyVariableArgEnergy, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + GROSS_ENERGY_MIN_INDEX).Value, a_args(nRangeDescisionIndex + GROSS_ENERGY_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_POW_NET_NetPower"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfThePowerVariableArgEnergy As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_POWER) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfThePowerVariableArgEnergy, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + NET_POWER_MIN_INDEX).Value, a_args(nRangeDescisionIndex + NET_POWER_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_ETOT_NET_NetEnergy"
                    Dim nStartOfTheEnergyVariableArgPower As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_ENERGY) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheEnergyVariableArgPower, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + NET_ENERGY_MIN_INDEX).Value, a_args(nRangeDescisionIndex + NET_ENERGY_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_ETOT_QN_Volume"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheTotalizer1VariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME) + 1
                    ' Limits come from offsets 15/16 and are converted with the volume unit block.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheTotalizer1VariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + VOLUME_MIN_INDEX).Value, a_args(nRangeDescisionIndex + VOLUME_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_TOT_QN_NormVolume"
                    Dim nStartOfTheNormVolumeArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_NORM_VOLUME) + 1
                    ' Uses the norm volume unit block with limits at offsets 17/18.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheNormVolumeArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + NORM_VOLUME_MIN_INDEX).Value, a_args(nRangeDescisionIndex + NORM_VOLUME_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_TOT_QM_Mass"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheMassVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_MASS) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheMassVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + MASS_MIN_INDEX).Value, a_args(nRangeDescisionIndex + MASS_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_Q_FAD_FAD"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheFadVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_VOLUME_FLOW) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheFadVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + FAD_MIN_INDEX).Value, a_args(nRangeDescisionIndex + FAD_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_Top1_Temperature1"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheTemperature1VariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_TEMPERATURE) + 1
                    ' Temperature 1 and temperature 2 share the temperature unit block, with
                    ' limits at 23/24 and 25/26.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheTemperature1VariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + TEMPERATURE1_MIN_INDEX).Value, a_args(nRangeDescisionIndex + TEMPERATURE1_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_Top2_Temperature2"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheTemperature2VariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_TEMPERATURE) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheTemperature2VariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + TEMPERATURE2_MIN_INDEX).Value, a_args(nRangeDescisionIndex + TEMPERATURE2_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_Pop1_Pressure"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfThePressureVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_PRESSURE) + 1
                    ' Limits at offsets 27/28 are converted with the pressure unit block.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfThePressureVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + PRESSURE_MIN_INDEX).Value, a_args(nRangeDescisionIndex + PRESSURE_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_RHO_Density"
                    'Search the start of the corresponding argument of the selected device variable
                    Dim nStartOfTheDensityVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_DENSITY) + 1
                    ' Limits at offsets 29/30 are converted with the density unit block.
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheDensityVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + DENSITY_MIN_INDEX).Value, a_args(nRangeDescisionIndex + DENSITY_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_H_Enthalpy"
                    ' Enthalpy gets only the "NaN" check; the range decision is ignored and no
                    ' unit conversion or separator normalisation happens.
                    If ((a_args(nRangeDescisionIndex + ENTHALPY_MIN_INDEX).Value) = "NaN") Or _
                        ((a_args(nRangeDescisionIndex + ENTHALPY_MAX_INDEX).Value) = "NaN") Then

                        Return ""

                    End If
                    ' The limits are joined exactly as supplied. For example, "0" and "5000" give
                    ' "0..5000", and a comma in either value stays in the result.
                    Return a_args(nRangeDescisionIndex + ENTHALPY_MIN_INDEX).Value & ".." & a_args(nRangeDescisionIndex + ENTHALPY_MAX_INDEX).Value


                Case "DDM_DV_C_HeatCapacity"
                    ' Heat capacity follows the enthalpy pattern: limits at offsets 33/34 are
                    ' checked for "NaN" and returned verbatim.
                    If ((a_args(nRangeDescisionIndex + HEAT_CAPACITY_MIN_INDEX).Value) = "NaN") Or _
                       ((a_args(nRangeDescisionIndex + HEAT_CAPACITY_MAX_INDEX).Value) = "NaN") Then

                        Return ""

                    End If
                    Return a_args(nRangeDescisionIndex + HEAT_CAPACITY_MIN_INDEX).Value & ".." & a_args(nRangeDescisionIndex + HEAT_CAPACITY_MAX_INDEX).Value

                Case "DDM_DV_REYN_ReynoldsNumber"

                    ' The Reynolds number limits at offsets 35/36 are handled the same way,
                    ' without conversion or the range decision.
                    If ((a_args(nRangeDescisionIndex + REYNOLDS_NUMBER_MIN_INDEX).Value) = "NaN") Or _
                        ((a_args(nRangeDescisionIndex + REYNOLDS_NUMBER_MAX_INDEX).Value) = "NaN") Then

                        Return ""

                    End If
                    Return a_args(nRangeDescisionIndex + REYNOLDS_NUMBER_MIN_INDEX).Value & ".." & a_args(nRangeDescisionIndex + REYNOLDS_NUMBER_MAX_INDEX).Value

                Case "DDM_DV_F_Frequency"
                    ' Frequency limits at offsets 37/38 are returned verbatim once neither is
                    ' "NaN".
                    If ((a_args(nRangeDescisionIndex + FREQUENCY_MIN_INDEX).Value) = "NaN") Or _
                        ((a_args(nRangeDescisionIndex + FREQUENCY_MAX_INDEX).Value) = "NaN") Then

                        Return ""

                    End If

                    Return a_args(nRangeDescisionIndex + FREQUENCY_MIN_INDEX).Value & ".." & a_args(nRangeDescisionIndex + FREQUENCY_MAX_INDEX).Value

                Case "DDM_DV_V_Velocity"
                    ' Velocity limits at offsets 39/40 are returned verbatim once neither is
                    ' "NaN".
                    If ((a_args(nRangeDescisionIndex + VELOCITY_MIN_INDEX).Value) = "NaN") Or _
                        ((a_args(nRangeDescisionIndex + VELOCITY_MAX_INDEX).Value) = "NaN") Then

                        Return ""

                    End If

                    Return a_args(nRangeDescisionIndex + VELOCITY_MIN_INDEX).Value & ".." & a_args(nRangeDescisionIndex + VELOCITY_MAX_INDEX).Value

                Case "DDM_DV_Top_CI_Temperature"

                    ' The external temperature uses the shared temperature unit block but its own
                    ' limits at offsets 43/44.
                    Dim nStartOfTheTemperature_ExternalVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_TEMPERATURE) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfTheTemperature_ExternalVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + TEMPERATURE_EXTERN_MIN_INDEX).Value, a_args(nRangeDescisionIndex + TEMPERATURE_EXTERN_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case "DDM_DV_Pop_CI_Pressure"

                    ' The external pressure uses the shared pressure unit block with limits at
                    ' offsets 41/42.
                    Dim nStartOfThePressure_ExternalVariableArg As Integer = SimpleHelpFunctions.ArgIndex(a_args, START_MARK_PRESSURE) + 1
                    RangeConversionResult = ConversionOfFixRange(a_args, a_env, nStartOfThePressure_ExternalVariableArg, UNIT_CONVERSION_ARGUMENT_LENGTH_EACH_UNIT, a_args(nRangeDescisionIndex + PRESSURE_EXTERN_MIN_INDEX).Value, a_args(nRangeDescisionIndex + PRESSURE_EXTERN_MAX_INDEX).Value, strRangeDescision)
                    Return RangeConversionResult

                Case Else
                    ' Any ident not listed gets an unbounded range, without reading limits or the
                    ' range decision.
                    Return "-INF..INF"
            End Select

        End Function

#End Region

    End Class
End Namespace
