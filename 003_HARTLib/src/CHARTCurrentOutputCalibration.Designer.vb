<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CHARTCurrentOutputCalibration
    Inherits CHARTCurrentOutputSimulation

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer


    'Control overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
        Me.CJaldetoProgressBar1.Steps = 4
        '
        'CHARTCurrentOutputCalibration
        '
        Me.Name = "CHARTCurrentOutputCalibration"
        Me.Steps = 4
        Me.ResumeLayout(False)

    End Sub

End Class
