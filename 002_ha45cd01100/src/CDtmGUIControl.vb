Imports IKS.DTM.FDT.Runtime
Imports System.Runtime.InteropServices


''' <summary>
''' Changing these GUIDs or the ProgId gives the control a new COM identity, so existing
''' registrations no longer match.
''' </summary>
<ComClass(CDtmGUIControl.ClassId, CDtmGUIControl.InterfaceId, CDtmGUIControl.EventsId), _
ProgId("ha45cd01_1_00.CDtmGUIControl"), _
ComVisible(True)> _
Public Class CDtmGUIControl

#Region "My GUID's - main registry entries"
    ' GuiD for the class itself
    Public Const ClassId As String = "91C1620C-DEFB-4759-92EC-AE5BD2ED0CD3"
    ' GUID for the Interface (Don't use IDispatch!)
    Public Const InterfaceId As String = "3B94A209-DB8D-4E8C-BAE8-5161C884200D"
    ' GUID for the interface with the event handler functions
    Public Const EventsId As String = "C8066DEF-B77D-4812-B4FA-12272C9F7790"
    ' Name of the actual Class
    Public Const ProgIdId As String = "ha45cd01_1_00.CDtmGUIControl"
#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Register/unregister functions, which register our stuff in the Registry"

    ''' <summary>
    ''' Runs when the assembly is registered for COM; it must stay paired with UnregisterFunction.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal t As System.Type)
        CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.IKS_DTM)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterFunction(ByVal t As System.Type)
        CRTRegisterServices.Unregister(t)
    End Sub

#End Region

#Region "Some methods being used extensively for accessing the communication interface"

    ' Generally no need to change for the actual DTM realization
    Public ReadOnly Property AssemblyName() As String
        Get
            ' Gives the full display name (name, version, culture, key token), not a file path.
            Return System.Reflection.Assembly.GetExecutingAssembly.ToString
        End Get
    End Property

#End Region

End Class
