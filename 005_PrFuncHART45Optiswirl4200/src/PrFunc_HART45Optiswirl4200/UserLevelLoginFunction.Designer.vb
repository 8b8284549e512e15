Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class UserLevelLoginFunction
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.LabelHeadline = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelUserLevelChangeResult = New System.Windows.Forms.Label
        Me.LabelCurrentUserLevel = New System.Windows.Forms.Label
        Me.LabelNewUserLevel = New System.Windows.Forms.Label
        Me.LabelPassword = New System.Windows.Forms.Label
        Me.ComboBoxCurrentUserLevel = New System.Windows.Forms.ComboBox
        Me.ComboBoxNewUserLevel = New System.Windows.Forms.ComboBox
        Me.ButtonSetNewUserLevel = New System.Windows.Forms.Button
        Me.TextBoxPassword1 = New PrFunc_HART45Optiswirl4200.TextBoxHex
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(554, 32)
        Me.Panel1.TabIndex = 0
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(15, 11)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 0
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Controls.Add(Me.LabelUserLevelChangeResult)
        Me.Panel2.Location = New System.Drawing.Point(0, 361)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(553, 36)
        Me.Panel2.TabIndex = 1
        '
        'LabelUserLevelChangeResult
        '
        Me.LabelUserLevelChangeResult.Location = New System.Drawing.Point(16, 12)
        Me.LabelUserLevelChangeResult.Name = "LabelUserLevelChangeResult"
        Me.LabelUserLevelChangeResult.Size = New System.Drawing.Size(150, 14)
        Me.LabelUserLevelChangeResult.TabIndex = 0
        Me.LabelUserLevelChangeResult.Text = "LabelChangeRequest"
        '
        'LabelCurrentUserLevel
        '
        Me.LabelCurrentUserLevel.Location = New System.Drawing.Point(18, 78)
        Me.LabelCurrentUserLevel.Name = "LabelCurrentUserLevel"
        Me.LabelCurrentUserLevel.Size = New System.Drawing.Size(156, 14)
        Me.LabelCurrentUserLevel.TabIndex = 2
        Me.LabelCurrentUserLevel.Text = "LabelUserLevel"
        '
        'LabelNewUserLevel
        '
        Me.LabelNewUserLevel.Location = New System.Drawing.Point(18, 112)
        Me.LabelNewUserLevel.Name = "LabelNewUserLevel"
        Me.LabelNewUserLevel.Size = New System.Drawing.Size(156, 14)
        Me.LabelNewUserLevel.TabIndex = 3
        Me.LabelNewUserLevel.Text = "LabelNewUserLevel"
        '
        'LabelPassword
        '
        Me.LabelPassword.Location = New System.Drawing.Point(18, 149)
        Me.LabelPassword.Name = "LabelPassword"
        Me.LabelPassword.Size = New System.Drawing.Size(156, 14)
        Me.LabelPassword.TabIndex = 4
        Me.LabelPassword.Text = "LabelPassword"
        '
        'ComboBoxCurrentUserLevel
        '
        Me.ComboBoxCurrentUserLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentUserLevel.Enabled = False
        Me.ComboBoxCurrentUserLevel.FormattingEnabled = True
        Me.ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(191, 75)
        Me.ComboBoxCurrentUserLevel.Name = "ComboBoxCurrentUserLevel"
        Me.ComboBoxCurrentUserLevel.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentUserLevel.TabIndex = 5
        '
        'ComboBoxNewUserLevel
        '
        Me.ComboBoxNewUserLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNewUserLevel.FormattingEnabled = True
        Me.ComboBoxNewUserLevel.Location = New System.Drawing.Point(191, 109)
        Me.ComboBoxNewUserLevel.Name = "ComboBoxNewUserLevel"
        Me.ComboBoxNewUserLevel.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxNewUserLevel.TabIndex = 6
        '
        'ButtonSetNewUserLevel
        '
        Me.ButtonSetNewUserLevel.Location = New System.Drawing.Point(191, 195)
        Me.ButtonSetNewUserLevel.Name = "ButtonSetNewUserLevel"
        Me.ButtonSetNewUserLevel.Size = New System.Drawing.Size(308, 26)
        Me.ButtonSetNewUserLevel.TabIndex = 7
        Me.ButtonSetNewUserLevel.Text = "Button1"
        Me.ButtonSetNewUserLevel.UseVisualStyleBackColor = True
        '
        'TextBoxPassword1
        '
        Me.TextBoxPassword1.Location = New System.Drawing.Point(191, 146)
        Me.TextBoxPassword1.Name = "TextBoxPassword1"
        Me.TextBoxPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxPassword1.TabIndex = 8
        Me.TextBoxPassword1.Text = "0"
        '
        'UserLevelLoginFunction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(555, 270)
        Me.Controls.Add(Me.TextBoxPassword1)
        Me.Controls.Add(Me.ButtonSetNewUserLevel)
        Me.Controls.Add(Me.ComboBoxNewUserLevel)
        Me.Controls.Add(Me.ComboBoxCurrentUserLevel)
        Me.Controls.Add(Me.LabelPassword)
        Me.Controls.Add(Me.LabelNewUserLevel)
        Me.Controls.Add(Me.LabelCurrentUserLevel)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "UserLevelLoginFunction"
        Me.Size = New System.Drawing.Size(555, 398)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelCurrentUserLevel As System.Windows.Forms.Label
    Friend WithEvents LabelNewUserLevel As System.Windows.Forms.Label
    Friend WithEvents LabelPassword As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentUserLevel As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxNewUserLevel As System.Windows.Forms.ComboBox
    Friend WithEvents LabelUserLevelChangeResult As System.Windows.Forms.Label
    Friend WithEvents ButtonSetNewUserLevel As System.Windows.Forms.Button
    Friend WithEvents TextBoxPassword1 As PrFunc_HART45Optiswirl4200.TextBoxHex

End Class
End Namespace
