<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationPulseOutputCtrl
  Inherits System.Windows.Forms.UserControl

  'UserControl-Überschreibungen löschen zunächst die Generierung von Dispose, um die Komponentenliste zu bereinigen.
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

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.nud_ValueNoOfPulses = New System.Windows.Forms.NumericUpDown
    Me.btn_SetValue = New System.Windows.Forms.Button
    Me.lbl_UnitPulseTestTime = New System.Windows.Forms.Label
    Me.lbl_PulseTestTime = New System.Windows.Forms.Label
    Me.tbx_ValuePulseTestTime = New System.Windows.Forms.TextBox
    Me.lbl_NoOfPulses = New System.Windows.Forms.Label
    Me.Panel1.SuspendLayout()
    CType(Me.nud_ValueNoOfPulses, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Controls.Add(Me.nud_ValueNoOfPulses)
    Me.Panel1.Controls.Add(Me.btn_SetValue)
    Me.Panel1.Controls.Add(Me.lbl_UnitPulseTestTime)
    Me.Panel1.Controls.Add(Me.lbl_PulseTestTime)
    Me.Panel1.Controls.Add(Me.tbx_ValuePulseTestTime)
    Me.Panel1.Controls.Add(Me.lbl_NoOfPulses)
    Me.Panel1.Location = New System.Drawing.Point(67, 76)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(439, 234)
    Me.Panel1.TabIndex = 0
    '
    'nud_ValueNoOfPulses
    '
    Me.nud_ValueNoOfPulses.Location = New System.Drawing.Point(168, 71)
    Me.nud_ValueNoOfPulses.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
    Me.nud_ValueNoOfPulses.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.nud_ValueNoOfPulses.Name = "nud_ValueNoOfPulses"
    Me.nud_ValueNoOfPulses.Size = New System.Drawing.Size(154, 20)
    Me.nud_ValueNoOfPulses.TabIndex = 18
    Me.nud_ValueNoOfPulses.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.nud_ValueNoOfPulses.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'btn_SetValue
    '
    Me.btn_SetValue.Location = New System.Drawing.Point(168, 123)
    Me.btn_SetValue.Name = "btn_SetValue"
    Me.btn_SetValue.Size = New System.Drawing.Size(154, 23)
    Me.btn_SetValue.TabIndex = 17
    Me.btn_SetValue.Text = "btn_SetValue"
    Me.btn_SetValue.UseVisualStyleBackColor = True
    '
    'lbl_UnitPulseTestTime
    '
    Me.lbl_UnitPulseTestTime.Location = New System.Drawing.Point(328, 97)
    Me.lbl_UnitPulseTestTime.Name = "lbl_UnitPulseTestTime"
    Me.lbl_UnitPulseTestTime.Size = New System.Drawing.Size(39, 20)
    Me.lbl_UnitPulseTestTime.TabIndex = 16
    Me.lbl_UnitPulseTestTime.Text = "s"
    Me.lbl_UnitPulseTestTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'lbl_PulseTestTime
    '
    Me.lbl_PulseTestTime.Location = New System.Drawing.Point(54, 97)
    Me.lbl_PulseTestTime.Name = "lbl_PulseTestTime"
    Me.lbl_PulseTestTime.Size = New System.Drawing.Size(108, 20)
    Me.lbl_PulseTestTime.TabIndex = 15
    Me.lbl_PulseTestTime.Text = "lbl_PulseTestTime"
    Me.lbl_PulseTestTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'tbx_ValuePulseTestTime
    '
    Me.tbx_ValuePulseTestTime.Location = New System.Drawing.Point(168, 97)
    Me.tbx_ValuePulseTestTime.Name = "tbx_ValuePulseTestTime"
    Me.tbx_ValuePulseTestTime.Size = New System.Drawing.Size(154, 20)
    Me.tbx_ValuePulseTestTime.TabIndex = 13
    Me.tbx_ValuePulseTestTime.Text = "0,5"
    Me.tbx_ValuePulseTestTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    '
    'lbl_NoOfPulses
    '
    Me.lbl_NoOfPulses.Location = New System.Drawing.Point(54, 71)
    Me.lbl_NoOfPulses.Name = "lbl_NoOfPulses"
    Me.lbl_NoOfPulses.Size = New System.Drawing.Size(108, 20)
    Me.lbl_NoOfPulses.TabIndex = 9
    Me.lbl_NoOfPulses.Text = "lbl_NoOfPulses"
    Me.lbl_NoOfPulses.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'CSimulationPulseOutputCtrl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.Panel1)
    Me.Name = "CSimulationPulseOutputCtrl"
    Me.Size = New System.Drawing.Size(589, 402)
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    CType(Me.nud_ValueNoOfPulses, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents btn_SetValue As System.Windows.Forms.Button
  Friend WithEvents lbl_UnitPulseTestTime As System.Windows.Forms.Label
  Friend WithEvents lbl_PulseTestTime As System.Windows.Forms.Label
  Friend WithEvents tbx_ValuePulseTestTime As System.Windows.Forms.TextBox
  Friend WithEvents lbl_NoOfPulses As System.Windows.Forms.Label
  Friend WithEvents nud_ValueNoOfPulses As System.Windows.Forms.NumericUpDown

End Class
