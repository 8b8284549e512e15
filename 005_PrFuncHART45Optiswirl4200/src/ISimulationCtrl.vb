' Contract between a host and a simulation control: the host switches simulation on or off, reads
' a function code and the current values as function arguments, and supplies a translator, while
' the control reports value changes and errors through events.
Imports IKS.DTM.PrivateFunctions

Interface ISimulationCtrl

    Event SimulationValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Event ReportError(ByVal a_caption As String, ByVal a_message As String)

#Region "enable simulation"
    Property SimulationEnabled() As Boolean
#End Region

#Region "Insert FunctionCode"
    ReadOnly Property FunctionCode() As Integer
#End Region

#Region "Insert simulation values"
    Function GetSimulationValues() As IFunctionArgument()
#End Region

#Region "set active language"
    Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
#End Region

End Interface
