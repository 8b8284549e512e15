Partial Class CHARTCurrentOutputSimulation
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CJaldetoLabel1 = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.CJaldetoLabel2 = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.CJaldetoButton1 = New JALDETO.GUI.Controls.CJaldetoButton
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 344)
        Me.CJaldetoProgressBar1.Name = "CJaldetoProgressBar1"
        '
        'CJaldetoLabel1
        '
        Me.CJaldetoLabel1.Caption = "Step"
        Me.CJaldetoLabel1.Location = New System.Drawing.Point(24, 64)
        Me.CJaldetoLabel1.Name = "CJaldetoLabel1"
        Me.CJaldetoLabel1.Size = New System.Drawing.Size(488, 96)
        Me.CJaldetoLabel1.TabIndex = 3
        '
        'CJaldetoLabel2
        '
        Me.CJaldetoLabel2.Caption = "CurrentValue"
        Me.CJaldetoLabel2.Location = New System.Drawing.Point(32, 192)
        Me.CJaldetoLabel2.Name = "CJaldetoLabel2"
        Me.CJaldetoLabel2.Size = New System.Drawing.Size(96, 16)
        Me.CJaldetoLabel2.TabIndex = 4
        Me.CJaldetoLabel2.Visible = False
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(136, 192)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(88, 20)
        Me.TextBox1.TabIndex = 5
        Me.TextBox1.Text = "4"
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TextBox1.Visible = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(232, 192)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "mA"
        Me.Label2.Visible = False
        '
        'CJaldetoButton1
        '
        Me.CJaldetoButton1.BackColor = System.Drawing.Color.LightGray
        Me.CJaldetoButton1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CJaldetoButton1.Location = New System.Drawing.Point(136, 232)
        Me.CJaldetoButton1.Name = "CJaldetoButton1"
        Me.CJaldetoButton1.ParentBackColorWhite = False
        Me.CJaldetoButton1.Size = New System.Drawing.Size(88, 21)
        Me.CJaldetoButton1.TabIndex = 7
        Me.CJaldetoButton1.Text = "SetCurrValue"
        Me.CJaldetoButton1.Visible = False
        '
        'CHARTCurrentOutputSimulation
        '
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(600, 344)
        Me.Caption = "Ctrl_CurrentOutputSimulation"
        Me.Controls.Add(Me.CJaldetoButton1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.CJaldetoLabel2)
        Me.Controls.Add(Me.CJaldetoLabel1)
        Me.Name = "CHARTCurrentOutputSimulation"
        Me.ShowErrorDlg = False
        Me.Size = New System.Drawing.Size(600, 416)
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoLabel1, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoLabel2, 0)
        Me.Controls.SetChildIndex(Me.TextBox1, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoButton1, 0)
        Me.ResumeLayout(False)

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CJaldetoLabel1 As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents CJaldetoLabel2 As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CJaldetoButton1 As JALDETO.GUI.Controls.CJaldetoButton

End Class
