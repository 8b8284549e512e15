Partial Class CDtmGUIControl
    Inherits DtmMainLib.GUI.CJaldetoActiveXInterface

#Region "designer generated code. MUST be kept at present."
    ' The IContainer variable component is needed for the Designer method 
    ' InitializeComponents
    Private components As System.ComponentModel.IContainer
    ' Required fo the Designer
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main initialization procedure for this user control
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.Name = "CDtmGUIControl"
        Me.Size = New System.Drawing.Size(776, 640)

    End Sub
#End Region

End Class
