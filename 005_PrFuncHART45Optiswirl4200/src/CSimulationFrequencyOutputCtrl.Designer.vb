<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationFrequencyOutputCtrl
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.btn_SetValue = New System.Windows.Forms.Button
        Me.lbl_UnitFrequency = New System.Windows.Forms.Label
        Me.tbx_ValueFrequency = New System.Windows.Forms.TextBox
        Me.lbl_Frequency = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btn_SetValue)
        Me.Panel1.Controls.Add(Me.lbl_UnitFrequency)
        Me.Panel1.Controls.Add(Me.tbx_ValueFrequency)
        Me.Panel1.Controls.Add(Me.lbl_Frequency)
        Me.Panel1.Location = New System.Drawing.Point(67, 76)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(439, 234)
        Me.Panel1.TabIndex = 0
        '
        'btn_SetValue
        '
        Me.btn_SetValue.Location = New System.Drawing.Point(172, 121)
        Me.btn_SetValue.Name = "btn_SetValue"
        Me.btn_SetValue.Size = New System.Drawing.Size(154, 23)
        Me.btn_SetValue.TabIndex = 8
        Me.btn_SetValue.Text = "btn_SetValue"
        Me.btn_SetValue.UseVisualStyleBackColor = True
        '
        'lbl_UnitFrequency
        '
        Me.lbl_UnitFrequency.Location = New System.Drawing.Point(332, 71)
        Me.lbl_UnitFrequency.Name = "lbl_UnitFrequency"
        Me.lbl_UnitFrequency.Size = New System.Drawing.Size(39, 20)
        Me.lbl_UnitFrequency.TabIndex = 2
        Me.lbl_UnitFrequency.Text = "Hz"
        Me.lbl_UnitFrequency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbx_ValueFrequency
        '
        Me.tbx_ValueFrequency.Location = New System.Drawing.Point(168, 71)
        Me.tbx_ValueFrequency.Name = "tbx_ValueFrequency"
        Me.tbx_ValueFrequency.Size = New System.Drawing.Size(154, 20)
        Me.tbx_ValueFrequency.TabIndex = 1
        Me.tbx_ValueFrequency.Text = "10"
        Me.tbx_ValueFrequency.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lbl_Frequency
        '
        Me.lbl_Frequency.Location = New System.Drawing.Point(54, 71)
        Me.lbl_Frequency.Name = "lbl_Frequency"
        Me.lbl_Frequency.Size = New System.Drawing.Size(108, 20)
        Me.lbl_Frequency.TabIndex = 0
        Me.lbl_Frequency.Text = "lbl_Frequency"
        Me.lbl_Frequency.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CSimulationFrequencyOutputCtrl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CSimulationFrequencyOutputCtrl"
        Me.Size = New System.Drawing.Size(589, 402)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btn_SetValue As System.Windows.Forms.Button
    Friend WithEvents lbl_UnitFrequency As System.Windows.Forms.Label
    Friend WithEvents tbx_ValueFrequency As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Frequency As System.Windows.Forms.Label

End Class
