<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class CGenericSimulation
	Inherits CSimulationBaseGUI

#Region " Windows Form Designer generated code "

	Private components As System.ComponentModel.IContainer

	'UserControl overrides dispose to clean up the component list.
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

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		' 
		' CGenericSimulation
		' 
		Me.SuspendLayout()
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.Name = "CGenericSimulation"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
