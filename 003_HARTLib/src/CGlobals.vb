Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI

''' <summary>
''' What the dialogs of this library share: the diagnosis categories and the library's translator.
''' </summary>
Friend Class CGlobals

    ''' <summary>
    ''' Diagnosis categories in rising severity, so the worst of several is the greatest.
    ''' </summary>
    Friend Enum eErrorCategory
        ecNoError = 0
        ecInformation
        ecWarning
        ecError
        ecMaintenanceRequireed
        ecOutOfSpecification
        ecFunctionCheck
        ecDeviceFailure
    End Enum

    ''' <summary>
    ''' A translator over the library's dictionary in the environment's language.
    ''' </summary>
    Friend Shared Function GetTranslator(ByVal a_env As IAppEnvironment) As CJaldetoPrivateGUITranslator
        Dim translator As New CJaldetoPrivateGUITranslator(a_env, "HARTLibDictionary", False)
        translator.RunTranslation(a_env.Language)
        Return translator
    End Function

End Class

''' <summary>
''' Index of each category's icon in the diagnosis tree's image list (the order CDiagnosis adds them).
''' </summary>
Friend Enum eIconIndex
    iiInformation = 0
    iiWarning = 1
    iiError = 2
    iiMaintenanceRequireed = 3
    iiOutOfSpecification = 4
    iiFunctionCheck = 5
    iiDeviceFailure = 6
End Enum
