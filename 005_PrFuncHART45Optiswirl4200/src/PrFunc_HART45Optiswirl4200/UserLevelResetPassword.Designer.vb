Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.CLSCompliant(False)> _
Partial Class UserLevelResetPassword
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.ButtonResetPassword = New System.Windows.Forms.Button()
        Me.LabelResetPassword = New System.Windows.Forms.Label()
        Me.ComboBoxCurrentUserLevel = New System.Windows.Forms.ComboBox()
        Me.LabelCurrentUserLevel = New System.Windows.Forms.Label()
        Me.TextBoxResetPassword1 = New TextBoxHex()
        Me.Panel1.SuspendLayout()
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
        Me.Panel1.TabIndex = 1
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(18, 9)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(206, 14)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(0, 214)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(555, 36)
        Me.Panel2.TabIndex = 2
        '
        'ButtonResetPassword
        '
        Me.ButtonResetPassword.Location = New System.Drawing.Point(235, 174)
        Me.ButtonResetPassword.Name = "ButtonResetPassword"
        Me.ButtonResetPassword.Size = New System.Drawing.Size(300, 30)
        Me.ButtonResetPassword.TabIndex = 16
        Me.ButtonResetPassword.Text = "ButtonResetPassword"
        Me.ButtonResetPassword.UseVisualStyleBackColor = True
        '
        'LabelResetPassword
        '
        Me.LabelResetPassword.Location = New System.Drawing.Point(18, 128)
        Me.LabelResetPassword.Name = "LabelResetPassword"
        Me.LabelResetPassword.Size = New System.Drawing.Size(156, 14)
        Me.LabelResetPassword.TabIndex = 13
        Me.LabelResetPassword.Text = "LabelResetPassword"
        '
        'ComboBoxCurrentUserLevel
        '
        Me.ComboBoxCurrentUserLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCurrentUserLevel.Enabled = False
        Me.ComboBoxCurrentUserLevel.FormattingEnabled = True
        Me.ComboBoxCurrentUserLevel.Location = New System.Drawing.Point(227, 75)
        Me.ComboBoxCurrentUserLevel.Name = "ComboBoxCurrentUserLevel"
        Me.ComboBoxCurrentUserLevel.Size = New System.Drawing.Size(308, 21)
        Me.ComboBoxCurrentUserLevel.TabIndex = 12
        '
        'LabelCurrentUserLevel
        '
        Me.LabelCurrentUserLevel.Location = New System.Drawing.Point(18, 78)
        Me.LabelCurrentUserLevel.Name = "LabelCurrentUserLevel"
        Me.LabelCurrentUserLevel.Size = New System.Drawing.Size(156, 14)
        Me.LabelCurrentUserLevel.TabIndex = 11
        Me.LabelCurrentUserLevel.Text = "LabelUserLevel"
        '
        'TextBoxResetPassword1
        '
        Me.TextBoxResetPassword1.Location = New System.Drawing.Point(227, 125)
        Me.TextBoxResetPassword1.Name = "TextBoxResetPassword1"
        Me.TextBoxResetPassword1.Size = New System.Drawing.Size(308, 20)
        Me.TextBoxResetPassword1.TabIndex = 17
        '
        'UserLevelResetPassword
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(555, 250)
        Me.AutoSize = True
        Me.Controls.Add(Me.TextBoxResetPassword1)
        Me.Controls.Add(Me.ButtonResetPassword)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.LabelResetPassword)
        Me.Controls.Add(Me.LabelCurrentUserLevel)
        Me.Controls.Add(Me.ComboBoxCurrentUserLevel)
        Me.Name = "UserLevelResetPassword"
        Me.Size = New System.Drawing.Size(555, 250)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ButtonResetPassword As System.Windows.Forms.Button
    Friend WithEvents LabelResetPassword As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCurrentUserLevel As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCurrentUserLevel As System.Windows.Forms.Label
    Friend WithEvents TextBoxResetPassword1 As TextBoxHex

End Class
End Namespace
