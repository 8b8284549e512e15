Imports System.Runtime.InteropServices
Imports IKS.DTM.FDT.Runtime
Imports DtmMainLib
Imports DtmMainLib.GUI
Imports DtmMainLib.DtmMain


<ProgId("ha45cd01_1_00.CDtmMain")> _
<ComVisible(True)> _
<ComClass(CDtmMain.ClassId, CDtmMain.InterfaceId, CDtmMain.EventsId)> _
Public Class CDtmMain
    Inherits CDtmMainPrototypeHART ' CDtmMainPrototypeHART

#Region "My GUID's - main registry entries"
    ' GuiD for the class itself
    Public Const ClassId As String = "74E75D99-7701-4446-825B-49684B8483B4"
    ' GUID for the Interface (Don't use IDispatch!)
    Public Const InterfaceId As String = "C288DF33-AFA7-4FE8-AE7E-F9CC39C4D05C"
    ' GUID for the interface with the event handler functions
    Public Const EventsId As String = "71427585-E572-438F-98C1-AE2DB78628F4"
    ' Name of the actual Class
    Public Const ProgIdId As String = "ha45cd01_1_00.CDtmMain"
#End Region

    Sub New()
        ' Shared, because instance members cannot be used before the base constructor has run.
        MyBase.New(GetInstallationPath(), False)
    End Sub

    Private Shared Function GetInstallationPath() As String
        Dim codebase As New System.Uri(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Assembly.CodeBase)
        Return System.IO.Path.GetDirectoryName(codebase.LocalPath) ' Just the folder path, w/o the prepending "file://"!
    End Function

#Region "Definitions for the Interface methods"
    ' Don't forget to change the InterfaceID GuiD also for any
    ' change in the interface inside this module!
    '
    ' Interface method to display a module dialog from the FDT side.
    Public Overrides Sub AboutDialog()
        ' Let's add some details to this
        Dim msg As String = "IKS DTM Version: "
        ' Without RTContext the message shows only the prefix, with no version.
        If RTContext IsNot Nothing Then
            ' GetType returns the runtime type, so a derived class reports its own assembly's
            ' version.
            Dim v As Version = System.Reflection.Assembly.GetAssembly([GetType]()).GetName().Version
            If v IsNot Nothing Then
                msg &= String.Format("{0}.{1}.{2}.{3}", v.Major, v.Minor, v.Build, v.Revision)
            Else
                msg &= "not yet accessible"
            End If
        End If
        MessageBox.Show(msg, "About IKS DTM")
    End Sub
#End Region

End Class
