Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CatchDeviceVariable
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If m_NeedSpecialDispose Then
                m_LoadImage_Font.Dispose()
                m_LoadImage_StrFormat.Dispose()
                m_StoreImage_Font.Dispose()
                m_StoreImage_StrFormat.Dispose()
                m_NeedSpecialDispose = False
            End If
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
        Me.components = New System.ComponentModel.Container()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LabelHeadline = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ComboBoxCaptureMode = New System.Windows.Forms.ComboBox()
        Me.LabelCaptureMode = New System.Windows.Forms.Label()
        Me.LabelDeviceType = New System.Windows.Forms.Label()
        Me.LabelH1 = New System.Windows.Forms.Label()
        Me.LabelDeviceID = New System.Windows.Forms.Label()
        Me.LabelH2 = New System.Windows.Forms.Label()
        Me.LabelSlotNumber = New System.Windows.Forms.Label()
        Me.LabelShedTime = New System.Windows.Forms.Label()
        Me.LabelSeconds = New System.Windows.Forms.Label()
        Me.ComboBoxCaptureCommand = New System.Windows.Forms.ComboBox()
        Me.LabelCaptureCommand = New System.Windows.Forms.Label()
        Me.ComboBoxSlotNumber = New System.Windows.Forms.ComboBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TextBoxDoubleShedTime = New TextBoxDouble()
        Me.TextBoxIntegerDeviceID = New TextBoxInteger32()
        Me.TextBoxIntegerDeviceType = New TextBoxInteger32()
        Me.TextBoxHexDeviceID = New TextBoxHex()
        Me.TextBoxHexDeviceType = New TextBoxHex()
        Me.Panel2.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(3, 9)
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
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 34)
        Me.Panel1.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = True
        Me.Panel2.Controls.Add(Me.PictureBox2)
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Location = New System.Drawing.Point(0, 360)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(800, 40)
        Me.Panel2.TabIndex = 11
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(353, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(162, 40)
        Me.PictureBox2.TabIndex = 41
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(23, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(162, 40)
        Me.PictureBox1.TabIndex = 40
        Me.PictureBox1.TabStop = False
        '
        'ComboBoxCaptureMode
        '
        Me.ComboBoxCaptureMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCaptureMode.FormattingEnabled = True
        Me.ComboBoxCaptureMode.Location = New System.Drawing.Point(239, 53)
        Me.ComboBoxCaptureMode.Name = "ComboBoxCaptureMode"
        Me.ComboBoxCaptureMode.Size = New System.Drawing.Size(276, 21)
        Me.ComboBoxCaptureMode.TabIndex = 12
        '
        'LabelCaptureMode
        '
        Me.LabelCaptureMode.Location = New System.Drawing.Point(20, 53)
        Me.LabelCaptureMode.Name = "LabelCaptureMode"
        Me.LabelCaptureMode.Size = New System.Drawing.Size(213, 23)
        Me.LabelCaptureMode.TabIndex = 13
        Me.LabelCaptureMode.Text = "LabelCaptureMode"
        '
        'LabelDeviceType
        '
        Me.LabelDeviceType.Location = New System.Drawing.Point(20, 86)
        Me.LabelDeviceType.Name = "LabelDeviceType"
        Me.LabelDeviceType.Size = New System.Drawing.Size(213, 23)
        Me.LabelDeviceType.TabIndex = 14
        Me.LabelDeviceType.Text = "LabelDeviceType"
        '
        'LabelH1
        '
        Me.LabelH1.Location = New System.Drawing.Point(577, 89)
        Me.LabelH1.Name = "LabelH1"
        Me.LabelH1.Size = New System.Drawing.Size(34, 13)
        Me.LabelH1.TabIndex = 17
        Me.LabelH1.Text = "LH1"
        '
        'LabelDeviceID
        '
        Me.LabelDeviceID.Location = New System.Drawing.Point(20, 118)
        Me.LabelDeviceID.Name = "LabelDeviceID"
        Me.LabelDeviceID.Size = New System.Drawing.Size(213, 23)
        Me.LabelDeviceID.TabIndex = 18
        Me.LabelDeviceID.Text = "LabelDeviceID"
        '
        'LabelH2
        '
        Me.LabelH2.Location = New System.Drawing.Point(577, 120)
        Me.LabelH2.Name = "LabelH2"
        Me.LabelH2.Size = New System.Drawing.Size(34, 13)
        Me.LabelH2.TabIndex = 21
        Me.LabelH2.Text = "LH2"
        '
        'LabelSlotNumber
        '
        Me.LabelSlotNumber.Location = New System.Drawing.Point(20, 181)
        Me.LabelSlotNumber.Name = "LabelSlotNumber"
        Me.LabelSlotNumber.Size = New System.Drawing.Size(213, 23)
        Me.LabelSlotNumber.TabIndex = 22
        Me.LabelSlotNumber.Text = "LabelSlotNumber"
        '
        'LabelShedTime
        '
        Me.LabelShedTime.Location = New System.Drawing.Point(20, 213)
        Me.LabelShedTime.Name = "LabelShedTime"
        Me.LabelShedTime.Size = New System.Drawing.Size(213, 23)
        Me.LabelShedTime.TabIndex = 24
        Me.LabelShedTime.Text = "LabelShedTime"
        '
        'LabelSeconds
        '
        Me.LabelSeconds.Location = New System.Drawing.Point(522, 214)
        Me.LabelSeconds.Name = "LabelSeconds"
        Me.LabelSeconds.Size = New System.Drawing.Size(12, 13)
        Me.LabelSeconds.TabIndex = 26
        Me.LabelSeconds.Text = "s"
        '
        'ComboBoxCaptureCommand
        '
        Me.ComboBoxCaptureCommand.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxCaptureCommand.FormattingEnabled = True
        Me.ComboBoxCaptureCommand.Location = New System.Drawing.Point(239, 149)
        Me.ComboBoxCaptureCommand.Name = "ComboBoxCaptureCommand"
        Me.ComboBoxCaptureCommand.Size = New System.Drawing.Size(276, 21)
        Me.ComboBoxCaptureCommand.TabIndex = 27
        '
        'LabelCaptureCommand
        '
        Me.LabelCaptureCommand.Location = New System.Drawing.Point(20, 149)
        Me.LabelCaptureCommand.Name = "LabelCaptureCommand"
        Me.LabelCaptureCommand.Size = New System.Drawing.Size(213, 23)
        Me.LabelCaptureCommand.TabIndex = 28
        Me.LabelCaptureCommand.Text = "LabelCaptureCommand"
        '
        'ComboBoxSlotNumber
        '
        Me.ComboBoxSlotNumber.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxSlotNumber.FormattingEnabled = True
        Me.ComboBoxSlotNumber.Location = New System.Drawing.Point(239, 181)
        Me.ComboBoxSlotNumber.Name = "ComboBoxSlotNumber"
        Me.ComboBoxSlotNumber.Size = New System.Drawing.Size(276, 21)
        Me.ComboBoxSlotNumber.TabIndex = 34
        '
        'Timer1
        '
        Me.Timer1.Interval = 180
        '
        'Timer2
        '
        Me.Timer2.Interval = 180
        '
        'TextBoxDoubleShedTime
        '
        Me.TextBoxDoubleShedTime.Location = New System.Drawing.Point(239, 213)
        Me.TextBoxDoubleShedTime.Name = "TextBoxDoubleShedTime"
        Me.TextBoxDoubleShedTime.Size = New System.Drawing.Size(277, 20)
        Me.TextBoxDoubleShedTime.TabIndex = 39
        Me.TextBoxDoubleShedTime.Text = "0,0"
        '
        'TextBoxIntegerDeviceID
        '
        Me.TextBoxIntegerDeviceID.Location = New System.Drawing.Point(239, 118)
        Me.TextBoxIntegerDeviceID.Name = "TextBoxIntegerDeviceID"
        Me.TextBoxIntegerDeviceID.Size = New System.Drawing.Size(276, 20)
        Me.TextBoxIntegerDeviceID.TabIndex = 38
        Me.TextBoxIntegerDeviceID.Text = "0"
        '
        'TextBoxIntegerDeviceType
        '
        Me.TextBoxIntegerDeviceType.Location = New System.Drawing.Point(239, 86)
        Me.TextBoxIntegerDeviceType.Name = "TextBoxIntegerDeviceType"
        Me.TextBoxIntegerDeviceType.Size = New System.Drawing.Size(276, 20)
        Me.TextBoxIntegerDeviceType.TabIndex = 37
        Me.TextBoxIntegerDeviceType.Text = "0"
        '
        'TextBoxHexDeviceID
        '
        Me.TextBoxHexDeviceID.Location = New System.Drawing.Point(615, 117)
        Me.TextBoxHexDeviceID.Name = "TextBoxHexDeviceID"
        Me.TextBoxHexDeviceID.Size = New System.Drawing.Size(123, 20)
        Me.TextBoxHexDeviceID.TabIndex = 36
        Me.TextBoxHexDeviceID.Text = "0"
        '
        'TextBoxHexDeviceType
        '
        Me.TextBoxHexDeviceType.Location = New System.Drawing.Point(615, 86)
        Me.TextBoxHexDeviceType.Name = "TextBoxHexDeviceType"
        Me.TextBoxHexDeviceType.Size = New System.Drawing.Size(123, 20)
        Me.TextBoxHexDeviceType.TabIndex = 35
        Me.TextBoxHexDeviceType.Text = "0"
        '
        'CatchDeviceVariable
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(800, 400)
        Me.Controls.Add(Me.TextBoxDoubleShedTime)
        Me.Controls.Add(Me.TextBoxIntegerDeviceID)
        Me.Controls.Add(Me.TextBoxIntegerDeviceType)
        Me.Controls.Add(Me.TextBoxHexDeviceID)
        Me.Controls.Add(Me.TextBoxHexDeviceType)
        Me.Controls.Add(Me.ComboBoxCaptureMode)
        Me.Controls.Add(Me.LabelCaptureMode)
        Me.Controls.Add(Me.LabelDeviceType)
        Me.Controls.Add(Me.LabelH1)
        Me.Controls.Add(Me.LabelDeviceID)
        Me.Controls.Add(Me.LabelH2)
        Me.Controls.Add(Me.LabelSlotNumber)
        Me.Controls.Add(Me.LabelShedTime)
        Me.Controls.Add(Me.LabelSeconds)
        Me.Controls.Add(Me.ComboBoxCaptureCommand)
        Me.Controls.Add(Me.LabelCaptureCommand)
        Me.Controls.Add(Me.ComboBoxSlotNumber)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CatchDeviceVariable"
        Me.Size = New System.Drawing.Size(800, 400)
        Me.Panel2.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ComboBoxCaptureMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCaptureMode As System.Windows.Forms.Label
    Friend WithEvents LabelDeviceType As System.Windows.Forms.Label
    Friend WithEvents TextBoxHexDeviceType As TextBoxHex
    Friend WithEvents LabelH1 As System.Windows.Forms.Label
    Friend WithEvents LabelDeviceID As System.Windows.Forms.Label
    Friend WithEvents LabelH2 As System.Windows.Forms.Label
    Friend WithEvents LabelSlotNumber As System.Windows.Forms.Label
    Friend WithEvents LabelShedTime As System.Windows.Forms.Label
    Friend WithEvents LabelSeconds As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCaptureCommand As System.Windows.Forms.ComboBox
    Friend WithEvents LabelCaptureCommand As System.Windows.Forms.Label
    Friend WithEvents TextBoxDoubleShedTime As TextBoxDouble
    Friend WithEvents TextBoxIntegerDeviceType As TextBoxInteger32
    Friend WithEvents TextBoxIntegerDeviceID As TextBoxInteger32
    Friend WithEvents TextBoxHexDeviceID As TextBoxHex
    Friend WithEvents ComboBoxSlotNumber As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

End Class
End Namespace
