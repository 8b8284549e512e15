<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimBaseGUI
    Inherits CSimBaseComm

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
        Me.lbl_Headline = New System.Windows.Forms.Label()
        Me.pnl_ActionArea = New System.Windows.Forms.Panel()
        Me.btn_StartStop = New CSimulationButton()
        Me.pnl_SimCtrlArea = New System.Windows.Forms.Panel()
        Me.lbl_Status = New System.Windows.Forms.Label()
        Me.pnl_ActionArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_Headline
        '
        Me.lbl_Headline.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_Headline.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Headline.Location = New System.Drawing.Point(0, 0)
        Me.lbl_Headline.Name = "lbl_Headline"
        Me.lbl_Headline.Size = New System.Drawing.Size(630, 35)
        Me.lbl_Headline.TabIndex = 0
        Me.lbl_Headline.Text = "lbl_Headline"
        Me.lbl_Headline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnl_ActionArea
        '
        Me.pnl_ActionArea.Controls.Add(Me.btn_StartStop)
        Me.pnl_ActionArea.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl_ActionArea.Location = New System.Drawing.Point(0, 529)
        Me.pnl_ActionArea.Name = "pnl_ActionArea"
        Me.pnl_ActionArea.Size = New System.Drawing.Size(630, 50)
        Me.pnl_ActionArea.TabIndex = 1
        '
        'btn_StartStop
        '
        Me.btn_StartStop.BackColor = System.Drawing.Color.Transparent
        Me.btn_StartStop.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btn_StartStop.Location = New System.Drawing.Point(82, 0)
        Me.btn_StartStop.Name = "btn_StartStop"
        Me.btn_StartStop.Size = New System.Drawing.Size(73, 35)
        Me.btn_StartStop.TabIndex = 0
        '
        'pnl_SimCtrlArea
        '
        Me.pnl_SimCtrlArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_SimCtrlArea.Location = New System.Drawing.Point(0, 35)
        Me.pnl_SimCtrlArea.Name = "pnl_SimCtrlArea"
        Me.pnl_SimCtrlArea.Size = New System.Drawing.Size(630, 494)
        Me.pnl_SimCtrlArea.TabIndex = 2
        '
        'lbl_Status
        '
        Me.lbl_Status.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_Status.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_Status.Location = New System.Drawing.Point(575, 5)
        Me.lbl_Status.Name = "lbl_Status"
        Me.lbl_Status.Size = New System.Drawing.Size(50, 25)
        Me.lbl_Status.TabIndex = 3
        Me.lbl_Status.Text = "Status"
        Me.lbl_Status.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CSimBaseGUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(630, 520)
        Me.Controls.Add(Me.lbl_Status)
        Me.Controls.Add(Me.pnl_SimCtrlArea)
        Me.Controls.Add(Me.pnl_ActionArea)
        Me.Controls.Add(Me.lbl_Headline)
        Me.Name = "CSimBaseGUI"
        Me.Size = New System.Drawing.Size(630, 579)
        Me.pnl_ActionArea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl_Headline As System.Windows.Forms.Label
    Friend WithEvents pnl_ActionArea As System.Windows.Forms.Panel
    Friend WithEvents pnl_SimCtrlArea As System.Windows.Forms.Panel
    Friend WithEvents btn_StartStop As CSimulationButton
    Friend WithEvents lbl_Status As System.Windows.Forms.Label

End Class
