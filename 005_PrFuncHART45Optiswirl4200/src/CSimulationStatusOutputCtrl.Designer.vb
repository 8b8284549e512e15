<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationStatusOutputCtrl
  Inherits System.Windows.Forms.UserControl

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

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.lbl_Value = New System.Windows.Forms.Label
    Me.cbx_SimulationValue = New System.Windows.Forms.ComboBox
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'lbl_Value
    '
    Me.lbl_Value.Location = New System.Drawing.Point(54, 71)
    Me.lbl_Value.Name = "lbl_Value"
    Me.lbl_Value.Size = New System.Drawing.Size(100, 21)
    Me.lbl_Value.TabIndex = 0
    Me.lbl_Value.Text = "lbl_Value"
    Me.lbl_Value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'cbx_SimulationValue
    '
    Me.cbx_SimulationValue.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cbx_SimulationValue.FormattingEnabled = True
    Me.cbx_SimulationValue.Items.AddRange(New Object() {"Low", "High"})
    Me.cbx_SimulationValue.Location = New System.Drawing.Point(168, 71)
    Me.cbx_SimulationValue.Name = "cbx_SimulationValue"
    Me.cbx_SimulationValue.Size = New System.Drawing.Size(154, 21)
    Me.cbx_SimulationValue.TabIndex = 1
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.cbx_SimulationValue)
    Me.Panel1.Controls.Add(Me.lbl_Value)
    Me.Panel1.Location = New System.Drawing.Point(67, 76)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(439, 234)
    Me.Panel1.TabIndex = 2
    '
    'CSimulationStatusOutputCtrl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.Panel1)
    Me.Name = "CSimulationStatusOutputCtrl"
    Me.Size = New System.Drawing.Size(589, 402)
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents lbl_Value As System.Windows.Forms.Label
  Friend WithEvents cbx_SimulationValue As System.Windows.Forms.ComboBox
  Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
