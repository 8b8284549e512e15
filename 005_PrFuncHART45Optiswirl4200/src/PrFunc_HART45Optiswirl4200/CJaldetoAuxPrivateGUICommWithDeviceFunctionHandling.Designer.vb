Namespace PrFunc_HART45Optiswirl4200
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling
        Inherits JALDETO.GUI.CJaldetoAuxPrivateGUICommWizardQuickSetup

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing AndAlso components IsNot Nothing Then
                    components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.SuspendLayout()
            '
            'CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Name = "CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling"
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
