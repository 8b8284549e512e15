<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationBaseGUI
    Inherits HARTLib.CSimulationBaseComm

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
        Me.pnl_ControlArea = New System.Windows.Forms.Panel
        Me.CSimulationButton1 = New HARTLib.CSimulationButton
        Me.lbl_Headline = New System.Windows.Forms.Label
        Me.pnl_SimCtrlArea = New System.Windows.Forms.Panel
        Me.lbl_SimStatus = New System.Windows.Forms.Label
        Me.pnl_ControlArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnl_ControlArea
        '
        Me.pnl_ControlArea.Controls.Add(Me.CSimulationButton1)
        Me.pnl_ControlArea.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnl_ControlArea.Location = New System.Drawing.Point(0, 470)
        Me.pnl_ControlArea.Name = "pnl_ControlArea"
        Me.pnl_ControlArea.Size = New System.Drawing.Size(630, 50)
        Me.pnl_ControlArea.TabIndex = 0
        '
        'CSimulationButton1
        '
        Me.CSimulationButton1.BackColor = System.Drawing.Color.Transparent
        Me.CSimulationButton1.Location = New System.Drawing.Point(82, 0)
        Me.CSimulationButton1.Name = "CSimulationButton1"
        Me.CSimulationButton1.Size = New System.Drawing.Size(75, 35)
        Me.CSimulationButton1.TabIndex = 0
        '
        'lbl_Headline
        '
        Me.lbl_Headline.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_Headline.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Headline.Location = New System.Drawing.Point(0, 0)
        Me.lbl_Headline.Name = "lbl_Headline"
        Me.lbl_Headline.Size = New System.Drawing.Size(630, 35)
        Me.lbl_Headline.TabIndex = 1
        Me.lbl_Headline.Text = "lbl_Headline"
        Me.lbl_Headline.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnl_SimCtrlArea
        '
        Me.pnl_SimCtrlArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnl_SimCtrlArea.Location = New System.Drawing.Point(0, 35)
        Me.pnl_SimCtrlArea.Name = "pnl_SimCtrlArea"
        Me.pnl_SimCtrlArea.Size = New System.Drawing.Size(630, 435)
        Me.pnl_SimCtrlArea.TabIndex = 2
        '
        'lbl_SimStatus
        '
        Me.lbl_SimStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_SimStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_SimStatus.Location = New System.Drawing.Point(575, 5)
        Me.lbl_SimStatus.Name = "lbl_SimStatus"
        Me.lbl_SimStatus.Size = New System.Drawing.Size(50, 25)
        Me.lbl_SimStatus.TabIndex = 0
        Me.lbl_SimStatus.Text = "Status"
        Me.lbl_SimStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CSimulationBaseGUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(630, 470)
        Me.Controls.Add(Me.lbl_SimStatus)
        Me.Controls.Add(Me.pnl_SimCtrlArea)
        Me.Controls.Add(Me.lbl_Headline)
        Me.Controls.Add(Me.pnl_ControlArea)
        Me.Name = "CSimulationBaseGUI"
        Me.Size = New System.Drawing.Size(630, 520)
        Me.pnl_ControlArea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnl_ControlArea As System.Windows.Forms.Panel
    Friend WithEvents lbl_Headline As System.Windows.Forms.Label
    Friend WithEvents pnl_SimCtrlArea As System.Windows.Forms.Panel
    Friend WithEvents CSimulationButton1 As HARTLib.CSimulationButton
    Friend WithEvents lbl_SimStatus As System.Windows.Forms.Label

End Class
