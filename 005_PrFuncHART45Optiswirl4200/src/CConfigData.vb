Imports System.ComponentModel

''' <summary>
''' The class is marked serializable so an instance can be written by a binary formatter together
''' with an object that holds it. All five fields are enums, so they are stored as their numbers.
''' </summary>
<Serializable()> _
Public Class CConfigData

    ''' <summary>
    ''' Every field is set once in New and is only exposed through a read-only property, so an
    ''' instance keeps the same configuration for its whole life.
    ''' </summary>
    Private m_FluidType As eFluidType

    ''' <summary>
    ''' Nothing ties this value to m_FluidType, so any combination, such as Liquid with Argon, is
    ''' stored exactly as it was passed in.
    ''' </summary>
    Private m_MediumType As eMediumType
    ''' <summary>
    ''' The two totalizer selections come from separate enums whose numbers start at 7 and 4, not at
    ''' 0.
    ''' </summary>
    Private m_FlowTotMeas As eFlowTotMeasurement
    Private m_EnergyTotMeas As eEnergyTotMeasurement
    Private m_MeterType As eMeterType

    ''' <summary>
    ''' Only Liquid has an explicit value, so the later members count up from it: Steam is 1, Gas 2,
    ''' WetGas 3 and GasMixture 4. All of them use section 1 of the Category key that eMediumType
    ''' continues with sections 2 to 5.
    ''' </summary>
    Public Enum eFluidType
        <Category("List.MediumType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Liquid = 0
        <Category("List.MediumType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Steam
        <Category("List.MediumType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Gas
        <Category("List.MediumType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> WetGas
        <Category("List.MediumType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> GasMixture
    End Enum


    ''' <summary>
    ''' The values are explicit and not in declaration order. The steam and water entries are 21 to
    ''' 23, Air is 19, the section 4 gases run from 0 to 18 and Unknown is 20, so sorting by number
    ''' does not give the listed order. Each Category string places its member in one section of the
    ''' shared key prefix.
    ''' </summary>
    Public Enum eMediumType
        <Category("List.MediumType.Section.2"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> SaturatedSteam = 21
        <Category("List.MediumType.Section.2"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> SuperheatedSteam = 22
        <Category("List.MediumType.Section.2"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Water = 23
        <Category("List.MediumType.Section.3"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Air = 19
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Ammonia = 0
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Argon = 1
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> iButane = 2
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> nButane = 3
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> CO = 4
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> CO2 = 5
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Ethane = 6
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Ethylene = 7
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> nHexane = 8
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Hydrogen = 9
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> HydrogenSulfide = 10
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Methane = 11
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Neon = 12
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Nitrogen = 13
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Oxygen = 14
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> iPethane = 15
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> nPetane = 16
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Propane = 17
        <Category("List.MediumType.Section.4"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Xenon = 18
        ''' <summary>
        ''' Unknown is 20, which puts it between Air (19) and SaturatedSteam (21) by number,
        ''' although its Category places it alone in section 5.
        ''' </summary>
        <Category("List.MediumType.Section.5"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Unknown = 20
    End Enum

    ''' <summary>
    ''' Only 7, 8 and 9 are named. A field of this type that was never assigned holds 0, which
    ''' matches no member.
    ''' </summary>
    Public Enum eFlowTotMeasurement
        <Category("List.FlowTotMeas.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> VolumeFlow = 7
        <Category("List.FlowTotMeas.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> NormVolumeFlow = 8
        <Category("List.FlowTotMeas.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> MassFlow = 9
    End Enum

    ''' <summary>
    ''' Only 4 and 6 are named, and 5 is left unused between them. A member appended without a
    ''' number would take 7.
    ''' </summary>
    Public Enum eEnergyTotMeasurement
        <Category("List.EnergyTotMeas.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> GrossPower = 4
        <Category("List.EnergyTotMeas.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> NetPower = 6
    End Enum

    ''' <summary>
    ''' The values run from 0 to 3 in declaration order, so Standard is also what an unassigned
    ''' field of this type holds.
    ''' </summary>
    Public Enum eMeterType
        <Category("List.MeterType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> Standard = 0
        <Category("List.MeterType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> GrossNetHeat = 1
        <Category("List.MeterType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> GrossNetHEat_DensByPres = 2
        <Category("List.MeterType.Section.1"), TypeConverter(GetType(CEnumTypeConverter)), Description("")> GrossNetHEat_DensByPres_FAD = 3
    End Enum

    ''' <summary>
    ''' Each argument is copied into its field without any range check. A VB enum variable can hold
    ''' any value of its underlying Integer, so a cast number that names no member is kept and later
    ''' returned by the matching property.
    ''' </summary>
    Public Sub New(ByVal a_FluidType As eFluidType, _
                   ByVal a_MediumType As eMediumType, _
                   ByVal a_FlowTotMeas As eFlowTotMeasurement, _
                   ByVal a_EnergyTotMeas As eEnergyTotMeasurement, _
                   ByVal a_MeterType As eMeterType)

        m_FluidType = a_FluidType
        m_MediumType = a_MediumType
        m_FlowTotMeas = a_FlowTotMeas
        m_EnergyTotMeas = a_EnergyTotMeas
        m_MeterType = a_MeterType
    End Sub

    ''' <summary>
    ''' This and the four properties below only return the value fixed in New. None of them has a
    ''' setter, so a different configuration needs a new instance.
    ''' </summary>
    Public ReadOnly Property FluidType() As eFluidType
        Get
            Return m_FluidType
        End Get
    End Property

    Public ReadOnly Property MediumType() As eMediumType
        Get
            Return m_MediumType
        End Get
    End Property

    Public ReadOnly Property FlowTotMeasurement() As eFlowTotMeasurement
        Get
            Return m_FlowTotMeas
        End Get
    End Property

    Public ReadOnly Property EnergyTotMeasurement() As eEnergyTotMeasurement
        Get
            Return m_EnergyTotMeas
        End Get
    End Property

    Public ReadOnly Property MeterType() As eMeterType
        Get
            Return m_MeterType
        End Get
    End Property
End Class
