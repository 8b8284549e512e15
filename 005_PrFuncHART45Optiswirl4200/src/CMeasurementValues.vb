''' <summary>
''' Container for one set of measured values, each paired with an integer unit code. The code is
''' stored as given and is never checked or converted here. Because the class is serializable, its
''' fields form the stored shape of the object. With binary serialization, renaming, removing or
''' retyping a field breaks reading data that was saved earlier.
''' </summary>
<System.Serializable()> _
Public Class CMeasurementValues
    ''' <summary>
    ''' Each quantity has a Double value and an Integer unit code, and both start at 0. An unset
    ''' quantity therefore cannot be told apart from a reading of 0 with unit code 0.
    ''' </summary>
    Private m_VolumeFlowValue As Double = 0
    ''' <summary>
    ''' The unit code belongs to m_VolumeFlowValue just above. Every quantity below keeps this
    ''' value-then-code order, so the field list, the constructor parameter list and the constructor
    ''' assignments can be checked against each other pair by pair.
    ''' </summary>
    Private m_VolumeFlowUnitCode As Integer = 0
    Private m_NormVolumeFlowValue As Double = 0
    Private m_NormVolumeFlowUnitCode As Integer = 0
    Private m_MassFlowValue As Double = 0
    Private m_MassFlowUnitCode As Integer = 0
    Private m_GrossPowerValue As Double = 0
    Private m_GrossPowerUnitCode As Integer = 0
    Private m_NetPowerValue As Double = 0
    Private m_NetPowerUnitCode As Integer = 0
    ''' <summary>
    ''' FAD is the sixth pair, so it takes constructor arguments 11 and 12: the value goes at 2 × 6
    ''' − 1 = 11 and the unit code at 2 × 6 = 12.
    ''' </summary>
    Private m_FADValue As Double = 0
    Private m_FADUnitCode As Integer = 0
    ''' <summary>
    ''' The Tot pairs are stored apart from the flow pairs with the same name stem. Nothing in this
    ''' class derives one from the other, so a caller that wants both to agree must set both.
    ''' </summary>
    Private m_VolumeTotValue As Double = 0
    Private m_VolumeTotUnitCode As Integer = 0
    Private m_NormVolumeTotValue As Double = 0
    Private m_NormVolumeTotUnitCode As Integer = 0
    Private m_MassTotValue As Double = 0
    Private m_MassTotUnitCode As Integer = 0
    Private m_GrossEnergyTotValue As Double = 0
    Private m_GrossEnergyTotUnitCode As Integer = 0
    Private m_NetEnergyTotValue As Double = 0
    Private m_NetEnergyTotUnitCode As Integer = 0
    ''' <summary>
    ''' Density is the twelfth pair, which puts it at constructor arguments 23 and 24. A caller that
    ''' counts from the end instead reaches it as the fifteenth pair back, at arguments 29 and 30
    ''' from the end.
    ''' </summary>
    Private m_DensityValue As Double = 0
    Private m_DensityUnitCode As Integer = 0
    ''' <summary>
    ''' Temp1 and Temp2 are separate storage slots. No code here copies, averages or chooses between
    ''' them, or between them and the TempSensor, TempExtern and TempHART pairs further down.
    ''' </summary>
    Private m_Temp1Value As Double = 0
	Private m_Temp1UnitCode As Integer = 0
	Private m_Temp2Value As Double = 0
    Private m_Temp2UnitCode As Integer = 0
	''' <summary>
	''' Pressure has a general pair here and three more pairs below (Sensor, Extern, HART). Each of
	''' the four is written and read on its own, so setting one leaves the other three unchanged.
	''' </summary>
	Private m_PressureValue As Double = 0
	Private m_PressureUnitCode As Integer = 0
	Private m_TempSensorValue As Double = 0
	Private m_TempSensorUnitCode As Integer = 0
    Private m_TempExternValue As Double = 0
	Private m_TempExternUnitCode As Integer = 0
	Private m_TempHARTValue As Double = 0
	Private m_TempHARTUnitCode As Integer = 0
	Private m_PressureSensorValue As Double = 0
	Private m_PressureSensorUnitCode As Integer = 0
    Private m_PressureExternValue As Double = 0
    Private m_PressureExternUnitCode As Integer = 0
    Private m_PressureHARTValue As Double = 0
    Private m_PressureHARTUnitCode As Integer = 0
    ''' <summary>
    ''' VortexFreq is pair 22, at constructor arguments 43 and 44.
    ''' </summary>
    Private m_VortexFreqValue As Double = 0
    Private m_VortexFreqUnitCode As Integer = 0
	Private m_VelocityValue As Double = 0
	Private m_VelocityUnitCode As Integer = 0
	Private m_SpecificEnthalpyValue As Double = 0
	Private m_SpecificEnthalpyUnitCode As Integer = 0
	Private m_SpecificHeatCapacityValue As Double = 0
	Private m_SpecificHeatCapacityUnitCode As Integer = 0
	''' <summary>
	''' ReynoldsNo is the last pair, at constructor arguments 51 and 52. Adding a new pair after it
	''' keeps every existing argument position. Inserting a pair anywhere earlier shifts every later
	''' argument by two, and every call site would still compile.
	''' </summary>
	Private m_ReynoldsNoValue As Double = 0
	Private m_ReynoldsNoUnitCode As Integer = 0

    ''' <summary>
    ''' Leaves every value and unit code at 0. Quantities must then be filled in through the
    ''' properties.
    ''' </summary>
    Public Sub New()
        'Do nothing
    End Sub

    ''' <summary>
    ''' The 52 arguments are positional and alternate value then unit code, in the same order as the
    ''' fields. Two swapped pairs of the same types still compile, so the argument order at each
    ''' call site must match this list exactly.
    ''' </summary>
    Public Sub New(ByVal a_VolumeFlowValue As Double, _
                   ByVal a_VolumeFlowUnitCode As Integer, _
                   ByVal a_NormVolumeFlowValue As Double, _
                   ByVal a_NormVolumeFlowUnitCode As Integer, _
                   ByVal a_MassFlowValue As Double, _
				   ByVal a_MassFlowUnitCode As Integer, _
				   ByVal a_GrossPowerValue As Double, _
				   ByVal a_GrossPowerUnitCode As Integer, _
				   ByVal a_NetPowerValue As Double, _
				   ByVal a_NetPowerUnitCode As Integer, _
				   ByVal a_FADValue As Double, _
				   ByVal a_FADUnitCode As Integer, _
				   ByVal a_VolumeTotValue As Double, _
				   ByVal a_VolumeTotUnitCode As Integer, _
				   ByVal a_NormVolumeTotValue As Double, _
				   ByVal a_NormVolumeTotUnitCode As Integer, _
				   ByVal a_MassTotValue As Double, _
				   ByVal a_MassTotUnitCode As Integer, _
				   ByVal a_GrossEnergyTotValue As Double, _
				   ByVal a_GrossEnergyTotUnitCode As Integer, _
				   ByVal a_NetEnergyTotValue As Double, _
				   ByVal a_NetEnergyTotUnitCode As Integer, _
				   ByVal a_DensityValue As Double, _
				   ByVal a_DensityUnitCode As Integer, _
				   ByVal a_Temp1Value As Double, _
				   ByVal a_Temp1UnitCode As Integer, _
				   ByVal a_Temp2Value As Double, _
				   ByVal a_Temp2UnitCode As Integer, _
				   ByVal a_PressureValue As Double, _
				   ByVal a_PressureUnitCode As Integer, _
				   ByVal a_TempSensorValue As Double, _
				   ByVal a_TempSensorUnitCode As Integer, _
				   ByVal a_TempExternValue As Double, _
				   ByVal a_TempExternUnitCode As Integer, _
				   ByVal a_TempHARTValue As Double, _
				   ByVal a_TempHARTUnitCode As Integer, _
				   ByVal a_PressureSensorValue As Double, _
				   ByVal a_PressureSensorUnitCode As Integer, _
				   ByVal a_PressureExternValue As Double, _
				   ByVal a_PressureExternUnitCode As Integer, _
				   ByVal a_PressureHARTValue As Double, _
				   ByVal a_PressureHARTUnitCode As Integer, _
				   ByVal a_VortexFreqValue As Double, _
				   ByVal a_VortexFreqUnitCode As Integer, _
				   ByVal a_VelocityValue As Double, _
				   ByVal a_VelocityUnitCode As Integer, _
				   ByVal a_SpecificEnthalpyValue As Double, _
				   ByVal a_SpecificEnthalpyUnitCode As Integer, _
				   ByVal a_SpecificHeatCapacityValue As Double, _
				   ByVal a_SpecificHeatCapacityUnitCode As Integer, _
				   ByVal a_ReynoldsNoValue As Double, _
				   ByVal a_ReynoldsNoUnitCode As Integer)
		' Plain assignments in parameter order. No argument is validated, so NaN, infinities and
		' any integer unit code are kept unchanged.
		m_VolumeFlowValue = a_VolumeFlowValue
		' Each parameter is ByVal and of a value type, so the field receives its own copy of the
		' number. Later changes to the caller's variables do not reach this object. No field
		' depends on another, so the order of these assignments does not affect the result.
		m_VolumeFlowUnitCode = a_VolumeFlowUnitCode
        m_NormVolumeFlowValue = a_NormVolumeFlowValue
        m_NormVolumeFlowUnitCode = a_NormVolumeFlowUnitCode
        m_MassFlowValue = a_MassFlowValue
		m_MassFlowUnitCode = a_MassFlowUnitCode
		m_GrossPowerValue = a_GrossPowerValue
		m_GrossPowerUnitCode = a_GrossPowerUnitCode
		m_NetPowerValue = a_NetPowerValue
		m_NetPowerUnitCode = a_NetPowerUnitCode
		m_FADValue = a_FADValue
		m_FADUnitCode = a_FADUnitCode
		m_VolumeTotValue = a_VolumeTotValue
		m_VolumeTotUnitCode = a_VolumeTotUnitCode
		m_NormVolumeTotValue = a_NormVolumeTotValue
		m_NormVolumeTotUnitCode = a_NormVolumeTotUnitCode
		m_MassTotValue = a_MassTotValue
		m_MassTotUnitCode = a_MassTotUnitCode
		m_GrossEnergyTotValue = a_GrossEnergyTotValue
		m_GrossEnergyTotUnitCode = a_GrossEnergyTotUnitCode
		m_NetEnergyTotValue = a_NetEnergyTotValue
		m_NetEnergyTotUnitCode = a_NetEnergyTotUnitCode
		' Density is filled from arguments 23 and 24. If a call site passes them one pair too
		' early or too late, density lands in NetEnergyTot or Temp1 with no compile error, because
		' all three pairs share the same Double and Integer types.
		m_DensityValue = a_DensityValue
		m_DensityUnitCode = a_DensityUnitCode
		m_Temp1Value = a_Temp1Value
		m_Temp1UnitCode = a_Temp1UnitCode
		m_Temp2Value = a_Temp2Value
		m_Temp2UnitCode = a_Temp2UnitCode
		m_PressureValue = a_PressureValue
		m_PressureUnitCode = a_PressureUnitCode
		' TempSensor is filled from arguments 31 and 32, TempExtern from 33 and 34, and TempHART
		' from 35 and 36.
		m_TempSensorValue = a_TempSensorValue
		m_TempSensorUnitCode = a_TempSensorUnitCode
		m_TempExternValue = a_TempExternValue
		m_TempExternUnitCode = a_TempExternUnitCode
		m_TempHARTValue = a_TempHARTValue
		m_TempHARTUnitCode = a_TempHARTUnitCode
		m_PressureSensorValue = a_PressureSensorValue
		m_PressureSensorUnitCode = a_PressureSensorUnitCode
		m_PressureExternValue = a_PressureExternValue
		m_PressureExternUnitCode = a_PressureExternUnitCode
		m_PressureHARTValue = a_PressureHARTValue
		m_PressureHARTUnitCode = a_PressureHARTUnitCode
		' VortexFreq and Velocity are filled from arguments 43 to 46, and the two enthalpy-related
		' pairs below from 47 to 50.
		m_VortexFreqValue = a_VortexFreqValue
		m_VortexFreqUnitCode = a_VortexFreqUnitCode
		m_VelocityValue = a_VelocityValue
		m_VelocityUnitCode = a_VelocityUnitCode
		m_SpecificEnthalpyValue = a_SpecificEnthalpyValue
		m_SpecificEnthalpyUnitCode = a_SpecificEnthalpyUnitCode
		m_SpecificHeatCapacityValue = a_SpecificHeatCapacityValue
		m_SpecificHeatCapacityUnitCode = a_SpecificHeatCapacityUnitCode
		' These are the last two of the 52 parameters, giving 26 pairs and 52 assignments. A
		' parameter added without a matching assignment still compiles, and its field would stay
		' at the initial 0 when this constructor is used.
		m_ReynoldsNoValue = a_ReynoldsNoValue
		m_ReynoldsNoUnitCode = a_ReynoldsNoUnitCode
	End Sub

    ''' <summary>
    ''' All properties are plain get and set, with no checks and no events. Changing a value after
    ''' the object has been handed to a CTrendData also changes that record, because CTrendData
    ''' keeps this same instance rather than a copy.
    ''' </summary>
    Public Property VolumeFlowValue() As Double
        Get
            ' The getter returns a Double, which is a value type, so the caller receives a copy.
            ' Changing that copy does not change this object; only the setter does.
            Return m_VolumeFlowValue
        End Get
        Set(ByVal Value As Double)
            ' NaN is stored as given. In Visual Basic, comparing NaN with any value using = gives
            ' False, even NaN = NaN. Code that checks readings from these properties must
            ' therefore use Double.IsNaN rather than equality.
            m_VolumeFlowValue = Value
        End Set
    End Property
    Public Property VolumeFlowUnitCode() As Integer
        Get
            Return m_VolumeFlowUnitCode
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer is accepted as a unit code, including negative numbers and codes no
            ' lookup knows. Turning the code into text or a conversion happens outside this class.
            m_VolumeFlowUnitCode = Value
        End Set
    End Property
    Public Property NormVolumeFlowValue() As Double
        Get
            Return m_NormVolumeFlowValue
        End Get
        Set(ByVal Value As Double)
            m_NormVolumeFlowValue = Value
        End Set
    End Property
    Public Property NormVolumeFlowUnitCode() As Integer
        Get
            Return m_NormVolumeFlowUnitCode
        End Get
        Set(ByVal Value As Integer)
            m_NormVolumeFlowUnitCode = Value
        End Set
    End Property
    Public Property MassFlowValue() As Double
        Get
            Return m_MassFlowValue
        End Get
        Set(ByVal Value As Double)
            m_MassFlowValue = Value
        End Set
    End Property
    Public Property MassFlowUnitCode() As Integer
        Get
            Return m_MassFlowUnitCode
        End Get
        Set(ByVal Value As Integer)
            m_MassFlowUnitCode = Value
        End Set
    End Property
    ''' <summary>
    ''' GrossPower and NetPower are independent fields. No difference, ratio or consistency check
    ''' between them is computed here.
    ''' </summary>
    Public Property GrossPowerValue() As Double
        Get
			Return m_GrossPowerValue
		End Get
		Set(ByVal Value As Double)
			m_GrossPowerValue = Value
		End Set
	End Property
    Public Property GrossPowerUnitCode() As Integer
        Get
			Return m_GrossPowerUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_GrossPowerUnitCode = Value
		End Set
    End Property
	Public Property NetPowerValue() As Double
        Get
			Return m_NetPowerValue
		End Get
		Set(ByVal Value As Double)
			m_NetPowerValue = Value
		End Set
	End Property
    Public Property NetPowerUnitCode() As Integer
        Get
			Return m_NetPowerUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_NetPowerUnitCode = Value
		End Set
	End Property
	Public Property FADValue() As Double
        Get
			Return m_FADValue
		End Get
		Set(ByVal Value As Double)
			m_FADValue = Value
		End Set
	End Property
    Public Property FADUnitCode() As Integer
        Get
			Return m_FADUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_FADUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' VolumeTotValue is not recalculated from VolumeFlowValue. It holds whatever was last passed
	''' to the constructor or to this setter.
	''' </summary>
	Public Property VolumeTotValue() As Double
		Get
			Return m_VolumeTotValue
		End Get
		Set(ByVal Value As Double)
			m_VolumeTotValue = Value
		End Set
	End Property
	Public Property VolumeTotUnitCode() As Integer
		Get
			Return m_VolumeTotUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_VolumeTotUnitCode = Value
		End Set
	End Property
	Public Property NormVolumeTotValue() As Double
		Get
			Return m_NormVolumeTotValue
		End Get
		Set(ByVal Value As Double)
			m_NormVolumeTotValue = Value
		End Set
	End Property
	Public Property NormVolumeTotUnitCode() As Integer
		Get
			Return m_NormVolumeTotUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_NormVolumeTotUnitCode = Value
		End Set
	End Property
	Public Property MassTotValue() As Double
		Get
			Return m_MassTotValue
		End Get
		Set(ByVal Value As Double)
			m_MassTotValue = Value
		End Set
	End Property
	Public Property MassTotUnitCode() As Integer
		Get
			Return m_MassTotUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_MassTotUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' The gross and net energy totals follow the same rule as the power pair: each holds only what
	''' was set on it.
	''' </summary>
	Public Property GrossEnergyTotValue() As Double
		Get
			Return m_GrossEnergyTotValue
		End Get
		Set(ByVal Value As Double)
			m_GrossEnergyTotValue = Value
		End Set
	End Property
	Public Property GrossEnergyTotUnitCode() As Integer
		Get
			Return m_GrossEnergyTotUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_GrossEnergyTotUnitCode = Value
		End Set
	End Property
	Public Property NetEnergyTotValue() As Double
		Get
			Return m_NetEnergyTotValue
		End Get
		Set(ByVal Value As Double)
			m_NetEnergyTotValue = Value
		End Set
	End Property
	Public Property NetEnergyTotUnitCode() As Integer
		Get
			Return m_NetEnergyTotUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_NetEnergyTotUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' Read by the density trend view as the Y value of each point.
	''' </summary>
	Public Property DensityValue() As Double
		Get
			' Returns the value most recently stored, either from constructor argument 23 or from
			' the setter below.
			Return m_DensityValue
		End Get
		Set(ByVal Value As Double)
			m_DensityValue = Value
		End Set
	End Property
	''' <summary>
	''' Passed by the density trend view to GetUnitText to produce the unit label.
	''' </summary>
	Public Property DensityUnitCode() As Integer
		Get
			Return m_DensityUnitCode
		End Get
		Set(ByVal Value As Integer)
			' Changing this code does not rescale DensityValue. For example, a stored value of
			' 998.2 is still 998.2 after the code changes, so switching units means converting the
			' number and setting both properties.
			m_DensityUnitCode = Value
		End Set
	End Property
	Public Property Temp1Value() As Double
		Get
			Return m_Temp1Value
		End Get
		Set(ByVal Value As Double)
			m_Temp1Value = Value
		End Set
	End Property
	Public Property Temp1UnitCode() As Integer
		Get
			Return m_Temp1UnitCode
		End Get
		Set(ByVal Value As Integer)
			m_Temp1UnitCode = Value
		End Set
	End Property
	''' <summary>
	''' Temp2Value has no link to Temp1Value. Setting one leaves the other at its previous value, or
	''' at 0 if it was never set.
	''' </summary>
	Public Property Temp2Value() As Double
		Get
			Return m_Temp2Value
		End Get
		Set(ByVal Value As Double)
			m_Temp2Value = Value
		End Set
	End Property
	Public Property Temp2UnitCode() As Integer
		Get
			Return m_Temp2UnitCode
		End Get
		Set(ByVal Value As Integer)
			m_Temp2UnitCode = Value
		End Set
	End Property
	Public Property PressureValue() As Double
		Get
			Return m_PressureValue
		End Get
		Set(ByVal Value As Double)
			m_PressureValue = Value
		End Set
	End Property
	Public Property PressureUnitCode() As Integer
		Get
			Return m_PressureUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_PressureUnitCode = Value
		End Set
	End Property
	Public Property TempSensorValue() As Double
		Get
			Return m_TempSensorValue
		End Get
		Set(ByVal Value As Double)
			m_TempSensorValue = Value
		End Set
	End Property
	Public Property TempSensorUnitCode() As Integer
		Get
			Return m_TempSensorUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_TempSensorUnitCode = Value
		End Set
	End Property
	Public Property TempExternValue() As Double
		Get
			Return m_TempExternValue
		End Get
		Set(ByVal Value As Double)
			m_TempExternValue = Value
		End Set
	End Property
	Public Property TempExternUnitCode() As Integer
		Get
			Return m_TempExternUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_TempExternUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' The HART temperature pair is the eighteenth pair, at constructor arguments 35 and 36. It is
	''' not filled from the sensor or external temperature pairs.
	''' </summary>
	Public Property TempHARTValue() As Double
		Get
			Return m_TempHARTValue
		End Get
		Set(ByVal Value As Double)
			m_TempHARTValue = Value
		End Set
	End Property
	Public Property TempHARTUnitCode() As Integer
		Get
			Return m_TempHARTUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_TempHARTUnitCode = Value
		End Set
	End Property
	Public Property PressureSensorValue() As Double
		Get
			Return m_PressureSensorValue
		End Get
		Set(ByVal Value As Double)
			m_PressureSensorValue = Value
		End Set
	End Property
	Public Property PressureSensorUnitCode() As Integer
		Get
			Return m_PressureSensorUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_PressureSensorUnitCode = Value
		End Set
	End Property
	Public Property PressureExternValue() As Double
		Get
			Return m_PressureExternValue
		End Get
		Set(ByVal Value As Double)
			m_PressureExternValue = Value
		End Set
	End Property
	Public Property PressureExternUnitCode() As Integer
		Get
			Return m_PressureExternUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_PressureExternUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' The HART pressure pair is the twenty-first pair, at constructor arguments 41 and 42. Like
	''' the other pressure pairs, it is set only directly.
	''' </summary>
	Public Property PressureHARTValue() As Double
		Get
			Return m_PressureHARTValue
		End Get
		Set(ByVal Value As Double)
			m_PressureHARTValue = Value
		End Set
	End Property
	Public Property PressureHARTUnitCode() As Integer
		Get
			Return m_PressureHARTUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_PressureHARTUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' VortexFreqValue is stored without any range check, so a negative or infinite frequency is
	''' returned unchanged.
	''' </summary>
	Public Property VortexFreqValue() As Double
		Get
			Return m_VortexFreqValue
		End Get
		Set(ByVal Value As Double)
			m_VortexFreqValue = Value
		End Set
	End Property
	Public Property VortexFreqUnitCode() As Integer
		Get
			Return m_VortexFreqUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_VortexFreqUnitCode = Value
		End Set
    End Property
	Public Property VelocityValue() As Double
		Get
			Return m_VelocityValue
		End Get
		Set(ByVal Value As Double)
			m_VelocityValue = Value
		End Set
	End Property
	Public Property VelocityUnitCode() As Integer
		Get
			Return m_VelocityUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_VelocityUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' The specific enthalpy pair is the twenty-fourth pair, at constructor arguments 47 and 48.
	''' The heat capacity pair that follows is at 49 and 50.
	''' </summary>
	Public Property SpecificEnthalpyValue() As Double
		Get
			Return m_SpecificEnthalpyValue
		End Get
		Set(ByVal Value As Double)
			m_SpecificEnthalpyValue = Value
		End Set
	End Property
	Public Property SpecificEnthalpyUnitCode() As Integer
		Get
			Return m_SpecificEnthalpyUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_SpecificEnthalpyUnitCode = Value
		End Set
	End Property
	Public Property SpecificHeatCapacityValue() As Double
		Get
			Return m_SpecificHeatCapacityValue
		End Get
		Set(ByVal Value As Double)
			m_SpecificHeatCapacityValue = Value
		End Set
	End Property
	Public Property SpecificHeatCapacityUnitCode() As Integer
		Get
			Return m_SpecificHeatCapacityUnitCode
		End Get
		Set(ByVal Value As Integer)
			m_SpecificHeatCapacityUnitCode = Value
		End Set
	End Property
	''' <summary>
	''' ReynoldsNoValue is stored with its own unit code like every other quantity. The class treats
	''' this pair the same as all the others and does not interpret the code.
	''' </summary>
	Public Property ReynoldsNoValue() As Double
		Get
			Return m_ReynoldsNoValue
		End Get
		Set(ByVal Value As Double)
			m_ReynoldsNoValue = Value
		End Set
	End Property
	Public Property ReynoldsNoUnitCode() As Integer
		Get
			Return m_ReynoldsNoUnitCode
		End Get
		Set(ByVal Value As Integer)
			' The final setter. A new quantity needs two properties added after this one, plus a
			' field pair, a parameter pair and two assignments, all kept in the same order.
			m_ReynoldsNoUnitCode = Value
		End Set
	End Property

End Class
