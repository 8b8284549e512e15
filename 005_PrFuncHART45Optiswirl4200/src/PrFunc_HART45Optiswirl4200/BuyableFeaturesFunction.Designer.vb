Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class BuyableFeaturesFunction
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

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
        Me.ButtonSetNewmeterType = New System.Windows.Forms.Button
        Me.LabelCurrentMeterType = New System.Windows.Forms.Label
        Me.LabelNewMeterType = New System.Windows.Forms.Label
        Me.LabelPassword = New System.Windows.Forms.Label
        Me.ComboBoxNewMeterType = New System.Windows.Forms.ComboBox
        Me.ComboBoxCurrentMeterType = New System.Windows.Forms.ComboBox
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelMeterTypeChangeResult = New System.Windows.Forms.Label
        Me.TextBoxPassword1 = New TextBoxHex
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonSetNewmeterType
        '
        Me.ButtonSetNewmeterType.Location = New System.Drawing.Point(191, 195)
        Me.ButtonSetNewmeterType.Name = "ButtonSetNewmeterType"
        Me.ButtonSetNewmeterType.Size = New System.Drawing.Size(308, 26)
        Me.ButtonSetNewmeterType.TabIndex = 0
        Me.ButtonSetNewmeterType.Text = "Button1"
        Me.ButtonSetNewmeterType.UseVisualStyleBackColor = True
        '
        'LabelCurrentMeterType
        '
        Me.LabelCurrentMeterType.Location = New System.Drawing.Point(18, 78)
        Me.LabelCurrentMeterType.Name = "LabelCurrentMeterType"
        Me.LabelCurrentMeterType.Size = New System.Drawing.Size(156, 14)
        Me.LabelCurrentMeterType.TabIndex = 1
        Me.LabelCurrentMeterType.Text = "LabelMeterType"
        '
        'LabelNewMeterType
        '
        Me.LabelNewMeterType.Location = New System.Drawing.Point(18, 112)
        Me.LabelNewMeterType.Name = "LabelNewMeterType"
        Me.LabelNewMeterType.Size = New System.Drawing.Size(156, 14)
        Me.LabelNewMeterType.TabIndex = 2
        Me.LabelNewMeterType.Text = "LabelNewMeterType"
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(18, 149)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(156, 14)
        Me.LabelPassword.TabIndex = 3
        Me.LabelPassword.Text = "LabelPassword"
        '
        'ComboBoxNewMeterType
        '
        Me.ComboBoxNewMeterType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNewMeterType.FormattingEnabled = True
        Me.ComboBoxNewMeterType.Location = New System.Drawing.Point(191, 109)
        Me.ComboBoxNewMeterType.Name = "ComboBoxNewMeterType"
        Me.ComboBoxNewMeterType.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxNewMeterType.TabIndex = 5
        '
        'ComboBoxCurrentMeterType
        '
        Me.ComboBoxCurrentMeterType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentMeterType.Enabled = False
        Me.ComboBoxCurrentMeterType.FormattingEnabled = True
        Me.ComboBoxCurrentMeterType.Location = New System.Drawing.Point(191, 75)
        Me.ComboBoxCurrentMeterType.Name = "ComboBoxCurrentMeterType"
        Me.ComboBoxCurrentMeterType.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentMeterType.TabIndex = 7
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(15, 11)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 8
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(545, 34)
        Me.Panel1.TabIndex = 9
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = True
        Me.Panel2.Controls.Add(Me.LabelMeterTypeChangeResult)
        Me.Panel2.Location = New System.Drawing.Point(2, 388)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(545, 36)
        Me.Panel2.TabIndex = 10
        '
        'LabelMeterTypeChangeResult
        '
        Me.LabelMeterTypeChangeResult.Location = New System.Drawing.Point(16, 12)
        Me.LabelMeterTypeChangeResult.Name = "LabelMeterTypeChangeResult"
        Me.LabelMeterTypeChangeResult.Size = New System.Drawing.Size(318, 14)
        Me.LabelMeterTypeChangeResult.TabIndex = 0
        Me.LabelMeterTypeChangeResult.Text = "LabelChangeRequest"
        '
        'TextBoxPassword1
        '
        Me.TextBoxPassword1.Location = New System.Drawing.Point(191, 146)
        Me.TextBoxPassword1.Name = "TextBoxPassword1"
        Me.TextBoxPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxPassword1.TabIndex = 11
        '
        'BuyableFeaturesFunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(540, 300)
        Me.Controls.Add(Me.TextBoxPassword1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ComboBoxCurrentMeterType)
        Me.Controls.Add(Me.ComboBoxNewMeterType)
        Me.Controls.Add(Me.LabelPassword)
        Me.Controls.Add(Me.LabelNewMeterType)
        Me.Controls.Add(Me.LabelCurrentMeterType)
        Me.Controls.Add(Me.ButtonSetNewmeterType)
        Me.Name = "BuyableFeaturesFunction"
        Me.Size = New System.Drawing.Size(548, 425)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ButtonSetNewmeterType As System.Windows.Forms.Button
    Friend WithEvents LabelCurrentMeterType As System.Windows.Forms.Label
    Friend WithEvents LabelNewMeterType As System.Windows.Forms.Label
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents ComboBoxNewMeterType As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxCurrentMeterType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelMeterTypeChangeResult As System.Windows.Forms.Label
    Friend WithEvents TextBoxPassword1 As TextBoxHex

End Class
End Namespace
