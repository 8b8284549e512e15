Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TwoPointCalibrateCurrentOutForService
    Inherits JALDETO.GUI.CWizardCtrl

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
        Me.Label1ForPanel1 = New System.Windows.Forms.Label
        Me.Label3ForPanel4 = New System.Windows.Forms.Label
        Me.Label2ForPanel4 = New System.Windows.Forms.Label
        Me.Label1ForPanel4 = New System.Windows.Forms.Label
        Me.Label1ForPanel3 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label1ForPanel2 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Label2ForPanel3 = New System.Windows.Forms.Label
        Me.Button1ForPanel3 = New System.Windows.Forms.Button
        Me.Label3ForPanel3 = New System.Windows.Forms.Label
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Button1ForPanel4 = New System.Windows.Forms.Button
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label1ForPanel5 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label1ForPanel1)
        Me.Panel1.Location = New System.Drawing.Point(3, 38)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(626, 379)
        Me.Panel1.TabIndex = 3
        '
        'Label1ForPanel1
        '
        Me.Label1ForPanel1.Location = New System.Drawing.Point(19, 30)
        Me.Label1ForPanel1.Name = "Label1ForPanel1"
        Me.Label1ForPanel1.Size = New System.Drawing.Size(572, 20)
        Me.Label1ForPanel1.TabIndex = 0
        Me.Label1ForPanel1.Text = "Label1ForPanel1"
        '
        'Label3ForPanel4
        '
        Me.Label3ForPanel4.Location = New System.Drawing.Point(265, 170)
        Me.Label3ForPanel4.Name = "Label3ForPanel4"
        Me.Label3ForPanel4.Size = New System.Drawing.Size(30, 20)
        Me.Label3ForPanel4.TabIndex = 2
        Me.Label3ForPanel4.Text = "mA"
        '
        'Label2ForPanel4
        '
        Me.Label2ForPanel4.Location = New System.Drawing.Point(19, 170)
        Me.Label2ForPanel4.Name = "Label2ForPanel4"
        Me.Label2ForPanel4.Size = New System.Drawing.Size(116, 20)
        Me.Label2ForPanel4.TabIndex = 1
        Me.Label2ForPanel4.Text = "Label1ForPanel4"
        '
        'Label1ForPanel4
        '
        Me.Label1ForPanel4.Location = New System.Drawing.Point(19, 30)
        Me.Label1ForPanel4.Name = "Label1ForPanel4"
        Me.Label1ForPanel4.Size = New System.Drawing.Size(541, 106)
        Me.Label1ForPanel4.TabIndex = 0
        Me.Label1ForPanel4.Text = "Label1ForPanel4"
        '
        'Label1ForPanel3
        '
        Me.Label1ForPanel3.Location = New System.Drawing.Point(19, 30)
        Me.Label1ForPanel3.Name = "Label1ForPanel3"
        Me.Label1ForPanel3.Size = New System.Drawing.Size(541, 106)
        Me.Label1ForPanel3.TabIndex = 0
        Me.Label1ForPanel3.Text = "Label1ForPanel3"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1ForPanel2)
        Me.Panel2.Location = New System.Drawing.Point(3, 38)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(627, 376)
        Me.Panel2.TabIndex = 0
        Me.Panel2.Visible = False
        '
        'Label1ForPanel2
        '
        Me.Label1ForPanel2.Location = New System.Drawing.Point(19, 30)
        Me.Label1ForPanel2.Name = "Label1ForPanel2"
        Me.Label1ForPanel2.Size = New System.Drawing.Size(572, 20)
        Me.Label1ForPanel2.TabIndex = 1
        Me.Label1ForPanel2.Text = "Label1ForPanel2"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label1ForPanel3)
        Me.Panel3.Controls.Add(Me.Label2ForPanel3)
        Me.Panel3.Controls.Add(Me.Button1ForPanel3)
        Me.Panel3.Controls.Add(Me.Label3ForPanel3)
        Me.Panel3.Location = New System.Drawing.Point(3, 38)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(626, 379)
        Me.Panel3.TabIndex = 1
        Me.Panel3.Visible = False
        '
        'Label2ForPanel3
        '
        Me.Label2ForPanel3.Location = New System.Drawing.Point(19, 170)
        Me.Label2ForPanel3.Name = "Label2ForPanel3"
        Me.Label2ForPanel3.Size = New System.Drawing.Size(116, 20)
        Me.Label2ForPanel3.TabIndex = 1
        Me.Label2ForPanel3.Text = "Label2ForPannel3"
        '
        'Button1ForPanel3
        '
        Me.Button1ForPanel3.Location = New System.Drawing.Point(135, 200)
        Me.Button1ForPanel3.Name = "Button1ForPanel3"
        Me.Button1ForPanel3.Size = New System.Drawing.Size(120, 23)
        Me.Button1ForPanel3.TabIndex = 1
        Me.Button1ForPanel3.Text = "Button1"
        Me.Button1ForPanel3.UseVisualStyleBackColor = True
        '
        'Label3ForPanel3
        '
        Me.Label3ForPanel3.Location = New System.Drawing.Point(265, 170)
        Me.Label3ForPanel3.Name = "Label3ForPanel3"
        Me.Label3ForPanel3.Size = New System.Drawing.Size(30, 20)
        Me.Label3ForPanel3.TabIndex = 1
        Me.Label3ForPanel3.Text = "mA"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Button1ForPanel4)
        Me.Panel4.Controls.Add(Me.Label3ForPanel4)
        Me.Panel4.Controls.Add(Me.Label2ForPanel4)
        Me.Panel4.Controls.Add(Me.Label1ForPanel4)
        Me.Panel4.Location = New System.Drawing.Point(3, 38)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(626, 379)
        Me.Panel4.TabIndex = 1
        Me.Panel4.Visible = False
        '
        'Button1ForPanel4
        '
        Me.Button1ForPanel4.Location = New System.Drawing.Point(135, 200)
        Me.Button1ForPanel4.Name = "Button1ForPanel4"
        Me.Button1ForPanel4.Size = New System.Drawing.Size(120, 23)
        Me.Button1ForPanel4.TabIndex = 3
        Me.Button1ForPanel4.Text = "Button1ForPanel4"
        Me.Button1ForPanel4.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label1ForPanel5)
        Me.Panel5.Location = New System.Drawing.Point(3, 38)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(626, 379)
        Me.Panel5.TabIndex = 4
        Me.Panel5.Visible = False
        '
        'Label1ForPanel5
        '
        Me.Label1ForPanel5.Location = New System.Drawing.Point(19, 28)
        Me.Label1ForPanel5.Name = "Label1ForPanel5"
        Me.Label1ForPanel5.Size = New System.Drawing.Size(572, 142)
        Me.Label1ForPanel5.TabIndex = 0
        Me.Label1ForPanel5.Text = "Label1ForPanel5"
        '
        'TwoPointCalibrateCurrentOutForService
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "TwoPointCalibrateCurrentOutForService"
        Me.NoOfSteps = 5
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.Panel2, 0)
        Me.Controls.SetChildIndex(Me.Panel3, 0)
        Me.Controls.SetChildIndex(Me.Panel4, 0)
        Me.Controls.SetChildIndex(Me.Panel5, 0)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1ForPanel1 As System.Windows.Forms.Label
    Friend WithEvents Label1ForPanel2 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Label1ForPanel3 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2ForPanel3 As System.Windows.Forms.Label
    Friend WithEvents Button1ForPanel3 As System.Windows.Forms.Button
    Friend WithEvents Label3ForPanel3 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Label1ForPanel4 As System.Windows.Forms.Label
    Friend WithEvents Label2ForPanel4 As System.Windows.Forms.Label
    Friend WithEvents Label3ForPanel4 As System.Windows.Forms.Label
    Friend WithEvents Button1ForPanel4 As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label1ForPanel5 As System.Windows.Forms.Label

End Class
End Namespace
