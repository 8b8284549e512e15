' Shared entry points that each preset two function arguments from the string constants below. The
' fluid and medium methods write a fluid code to a_args(0) and a medium code to a_args(1). The
' temp-source methods write TEMPSOURCE1_INTERNAL and TEMPSOURCE2_NOT_AVALILABLE to the same two
' slots. Every method writes only those two slots and never reads a_env, so callers must pass at
' least two arguments, or an index exception follows. The values written are the raw strings, such
' as "23", not numbers.
Imports IKS.DTM.PrivateFunctions
Namespace PrFunc_HART45Optiswirl4200
''' <summary>
''' The class holds no state, so each method stands alone and may be called in any order or
''' repeatedly with the same result.
''' </summary>
Public Class InitializeWizard

#Region "Const from Variables config file"

    'fluids
    Const FLUID_LIQUID As String = "0"
    Const FLUID_STEAM As String = "1"
    Const FLUID_GAS As String = "2"

    'medium classes
    Const MEDIUM_WATER As String = "23"
    Const MEDIUM_SATURATED_STEAM As String = "21"
    Const MEDIUM_SUPERHEATED_STEAM As String = "22"
    Const MEDIUM_AIR As String = "19"

    'Temp. External 1
    Const TEMPSOURCE1_INTERNAL As String = "0"
    Const TEMPSOURCE2_NOT_AVALILABLE As String = "4"

#End Region

    Public Shared Sub InitializeLiquids(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_LIQUID
        a_args(1).Value = MEDIUM_WATER
    End Sub

    Public Shared Sub InitializeSaturatedSteam(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_STEAM
        a_args(1).Value = MEDIUM_SATURATED_STEAM
    End Sub

    Public Shared Sub InitializeSuperheatedSteam(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_STEAM
        a_args(1).Value = MEDIUM_SUPERHEATED_STEAM
    End Sub

    ''' <summary>
    ''' Heat measurement reuses the saturated steam pair, so its result matches
    ''' InitializeSaturatedSteam exactly.
    ''' </summary>
    Public Shared Sub InitializeHeatMeasurement(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_STEAM
        a_args(1).Value = MEDIUM_SATURATED_STEAM
    End Sub

    Public Shared Sub InitializeGasFluidMedium(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_GAS
        a_args(1).Value = MEDIUM_AIR
    End Sub

    Public Shared Sub InitializeGasTempSources(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = TEMPSOURCE1_INTERNAL
        a_args(1).Value = TEMPSOURCE2_NOT_AVALILABLE
    End Sub

    ''' <summary>
    ''' The FAD methods write the same pairs as their gas counterparts: FLUID_GAS with MEDIUM_AIR
    ''' here, and the same two temp sources below.
    ''' </summary>
    Public Shared Sub InitializeFADFluidMedium(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = FLUID_GAS
        a_args(1).Value = MEDIUM_AIR
    End Sub

    Public Shared Sub InitializeFADTempSources(ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        a_args(0).Value = TEMPSOURCE1_INTERNAL
        a_args(1).Value = TEMPSOURCE2_NOT_AVALILABLE
    End Sub

End Class
End Namespace
