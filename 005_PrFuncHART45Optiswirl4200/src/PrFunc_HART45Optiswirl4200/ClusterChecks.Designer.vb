Namespace PrFunc_HART45Optiswirl4200
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClusterChecks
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
        Me.LabelClusterFailurePresent = New System.Windows.Forms.Label()
        Me.TextBoxClusterFailurePresent = New System.Windows.Forms.TextBox()
        Me.LabelClusterNumber = New System.Windows.Forms.Label()
        Me.TextBoxClusterNumber = New System.Windows.Forms.TextBox()
        Me.LabelParametersToCheck = New System.Windows.Forms.Label()
        Me.ListBoxParametersToCheck = New System.Windows.Forms.ListBox()
        Me.ButtonRefresh = New System.Windows.Forms.Button()
        Me.LabelVolumeFlow = New System.Windows.Forms.Label()
        Me.LabelNormVolumeFlow = New System.Windows.Forms.Label()
        Me.LabelMassFlow = New System.Windows.Forms.Label()
        Me.LabelPressure = New System.Windows.Forms.Label()
        Me.LabelFrequency = New System.Windows.Forms.Label()
        Me.LabelVelocity = New System.Windows.Forms.Label()
        Me.TextBoxVolumeFlowMin = New System.Windows.Forms.TextBox()
        Me.TextBoxNormVolumeFlowMin = New System.Windows.Forms.TextBox()
        Me.TextBoxMassFlowMin = New System.Windows.Forms.TextBox()
        Me.TextBoxPressureMin = New System.Windows.Forms.TextBox()
        Me.TextBoxFrequencyMin = New System.Windows.Forms.TextBox()
        Me.TextBoxVelocityMin = New System.Windows.Forms.TextBox()
        Me.LabelVolumeFlowUnit1 = New System.Windows.Forms.Label()
        Me.LabelNormVolumeFlowUnit1 = New System.Windows.Forms.Label()
        Me.LabelMassFlowUnit1 = New System.Windows.Forms.Label()
        Me.LabelPressureUnit1 = New System.Windows.Forms.Label()
        Me.LabelFrequencyUnit1 = New System.Windows.Forms.Label()
        Me.LabelVelocityUnit1 = New System.Windows.Forms.Label()
        Me.LabelVolumeFlowUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxVolumeFlowMax = New System.Windows.Forms.TextBox()
        Me.LabelNormVolumeFlowUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxNormVolumeFlowMax = New System.Windows.Forms.TextBox()
        Me.LabelMassFlowUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxMassFlowMax = New System.Windows.Forms.TextBox()
        Me.LabelPressureUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxPressureMax = New System.Windows.Forms.TextBox()
        Me.LabelFrequencyUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxFrequencyMax = New System.Windows.Forms.TextBox()
        Me.LabelVelocityUnit2 = New System.Windows.Forms.Label()
        Me.TextBoxVelocityMax = New System.Windows.Forms.TextBox()
        Me.LabelMin1 = New System.Windows.Forms.Label()
        Me.LabelMin2 = New System.Windows.Forms.Label()
        Me.LabelMin3 = New System.Windows.Forms.Label()
        Me.LabelMin4 = New System.Windows.Forms.Label()
        Me.LabelMin5 = New System.Windows.Forms.Label()
        Me.LabelMin6 = New System.Windows.Forms.Label()
        Me.LabelMax1 = New System.Windows.Forms.Label()
        Me.LabelMax2 = New System.Windows.Forms.Label()
        Me.LabelMax3 = New System.Windows.Forms.Label()
        Me.LabelMax4 = New System.Windows.Forms.Label()
        Me.LabelMax5 = New System.Windows.Forms.Label()
        Me.LabelMax6 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LabelParameterRangesHeadline = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.LabelHeadline)
        Me.Panel1.Location = New System.Drawing.Point(0, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1053, 52)
        Me.Panel1.TabIndex = 11
        '
        'LabelHeadline
        '
        Me.LabelHeadline.Location = New System.Drawing.Point(3, 18)
        Me.LabelHeadline.Name = "LabelHeadline"
        Me.LabelHeadline.Size = New System.Drawing.Size(612, 15)
        Me.LabelHeadline.TabIndex = 1
        Me.LabelHeadline.Text = "LabelHeadline"
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = True
        Me.Panel2.Location = New System.Drawing.Point(0, 554)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1053, 36)
        Me.Panel2.TabIndex = 12
        '
        'LabelClusterFailurePresent
        '
        Me.LabelClusterFailurePresent.Location = New System.Drawing.Point(11, 85)
        Me.LabelClusterFailurePresent.Name = "LabelClusterFailurePresent"
        Me.LabelClusterFailurePresent.Size = New System.Drawing.Size(244, 33)
        Me.LabelClusterFailurePresent.TabIndex = 13
        Me.LabelClusterFailurePresent.Text = "LabelCluster"
        '
        'TextBoxClusterFailurePresent
        '
        Me.TextBoxClusterFailurePresent.Location = New System.Drawing.Point(14, 101)
        Me.TextBoxClusterFailurePresent.Name = "TextBoxClusterFailurePresent"
        Me.TextBoxClusterFailurePresent.ReadOnly = True
        Me.TextBoxClusterFailurePresent.Size = New System.Drawing.Size(350, 20)
        Me.TextBoxClusterFailurePresent.TabIndex = 14
        Me.TextBoxClusterFailurePresent.Text = "---"
        '
        'LabelClusterNumber
        '
        Me.LabelClusterNumber.Location = New System.Drawing.Point(11, 134)
        Me.LabelClusterNumber.Name = "LabelClusterNumber"
        Me.LabelClusterNumber.Size = New System.Drawing.Size(348, 29)
        Me.LabelClusterNumber.TabIndex = 15
        Me.LabelClusterNumber.Text = "LabelClusterNumber"
        '
        'TextBoxClusterNumber
        '
        Me.TextBoxClusterNumber.Location = New System.Drawing.Point(14, 150)
        Me.TextBoxClusterNumber.Name = "TextBoxClusterNumber"
        Me.TextBoxClusterNumber.ReadOnly = True
        Me.TextBoxClusterNumber.Size = New System.Drawing.Size(350, 20)
        Me.TextBoxClusterNumber.TabIndex = 16
        Me.TextBoxClusterNumber.Text = "0"
        '
        'LabelParametersToCheck
        '
        Me.LabelParametersToCheck.Location = New System.Drawing.Point(11, 193)
        Me.LabelParametersToCheck.Name = "LabelParametersToCheck"
        Me.LabelParametersToCheck.Size = New System.Drawing.Size(238, 23)
        Me.LabelParametersToCheck.TabIndex = 18
        Me.LabelParametersToCheck.Text = "LabelParametersToCheck"
        '
        'ListBoxParametersToCheck
        '
        Me.ListBoxParametersToCheck.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.ListBoxParametersToCheck.FormattingEnabled = True
        Me.ListBoxParametersToCheck.Location = New System.Drawing.Point(14, 210)
        Me.ListBoxParametersToCheck.Name = "ListBoxParametersToCheck"
        Me.ListBoxParametersToCheck.Size = New System.Drawing.Size(350, 277)
        Me.ListBoxParametersToCheck.TabIndex = 20
        '
        'ButtonRefresh
        '
        Me.ButtonRefresh.Location = New System.Drawing.Point(14, 508)
        Me.ButtonRefresh.Name = "ButtonRefresh"
        Me.ButtonRefresh.Size = New System.Drawing.Size(169, 31)
        Me.ButtonRefresh.TabIndex = 21
        Me.ButtonRefresh.Text = "Button1"
        Me.ButtonRefresh.UseVisualStyleBackColor = True
        '
        'LabelVolumeFlow
        '
        Me.LabelVolumeFlow.Location = New System.Drawing.Point(12, 15)
        Me.LabelVolumeFlow.Name = "LabelVolumeFlow"
        Me.LabelVolumeFlow.Size = New System.Drawing.Size(147, 23)
        Me.LabelVolumeFlow.TabIndex = 22
        Me.LabelVolumeFlow.Text = "Label1"
        '
        'LabelNormVolumeFlow
        '
        Me.LabelNormVolumeFlow.Location = New System.Drawing.Point(12, 41)
        Me.LabelNormVolumeFlow.Name = "LabelNormVolumeFlow"
        Me.LabelNormVolumeFlow.Size = New System.Drawing.Size(147, 23)
        Me.LabelNormVolumeFlow.TabIndex = 23
        Me.LabelNormVolumeFlow.Text = "Label1"
        '
        'LabelMassFlow
        '
        Me.LabelMassFlow.Location = New System.Drawing.Point(12, 67)
        Me.LabelMassFlow.Name = "LabelMassFlow"
        Me.LabelMassFlow.Size = New System.Drawing.Size(147, 23)
        Me.LabelMassFlow.TabIndex = 24
        Me.LabelMassFlow.Text = "Label1"
        '
        'LabelPressure
        '
        Me.LabelPressure.Location = New System.Drawing.Point(12, 93)
        Me.LabelPressure.Name = "LabelPressure"
        Me.LabelPressure.Size = New System.Drawing.Size(147, 23)
        Me.LabelPressure.TabIndex = 25
        Me.LabelPressure.Text = "Label1"
        '
        'LabelFrequency
        '
        Me.LabelFrequency.Location = New System.Drawing.Point(12, 119)
        Me.LabelFrequency.Name = "LabelFrequency"
        Me.LabelFrequency.Size = New System.Drawing.Size(147, 23)
        Me.LabelFrequency.TabIndex = 26
        Me.LabelFrequency.Text = "Label1"
        '
        'LabelVelocity
        '
        Me.LabelVelocity.Location = New System.Drawing.Point(12, 145)
        Me.LabelVelocity.Name = "LabelVelocity"
        Me.LabelVelocity.Size = New System.Drawing.Size(147, 23)
        Me.LabelVelocity.TabIndex = 27
        Me.LabelVelocity.Text = "Label1"
        '
        'TextBoxVolumeFlowMin
        '
        Me.TextBoxVolumeFlowMin.Location = New System.Drawing.Point(210, 12)
        Me.TextBoxVolumeFlowMin.Name = "TextBoxVolumeFlowMin"
        Me.TextBoxVolumeFlowMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxVolumeFlowMin.TabIndex = 28
        '
        'TextBoxNormVolumeFlowMin
        '
        Me.TextBoxNormVolumeFlowMin.Location = New System.Drawing.Point(210, 38)
        Me.TextBoxNormVolumeFlowMin.Name = "TextBoxNormVolumeFlowMin"
        Me.TextBoxNormVolumeFlowMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxNormVolumeFlowMin.TabIndex = 29
        '
        'TextBoxMassFlowMin
        '
        Me.TextBoxMassFlowMin.Location = New System.Drawing.Point(210, 64)
        Me.TextBoxMassFlowMin.Name = "TextBoxMassFlowMin"
        Me.TextBoxMassFlowMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxMassFlowMin.TabIndex = 30
        '
        'TextBoxPressureMin
        '
        Me.TextBoxPressureMin.Location = New System.Drawing.Point(210, 90)
        Me.TextBoxPressureMin.Name = "TextBoxPressureMin"
        Me.TextBoxPressureMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxPressureMin.TabIndex = 31
        '
        'TextBoxFrequencyMin
        '
        Me.TextBoxFrequencyMin.Location = New System.Drawing.Point(210, 116)
        Me.TextBoxFrequencyMin.Name = "TextBoxFrequencyMin"
        Me.TextBoxFrequencyMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxFrequencyMin.TabIndex = 32
        '
        'TextBoxVelocityMin
        '
        Me.TextBoxVelocityMin.Location = New System.Drawing.Point(210, 142)
        Me.TextBoxVelocityMin.Name = "TextBoxVelocityMin"
        Me.TextBoxVelocityMin.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxVelocityMin.TabIndex = 33
        '
        'LabelVolumeFlowUnit1
        '
        Me.LabelVolumeFlowUnit1.Location = New System.Drawing.Point(316, 15)
        Me.LabelVolumeFlowUnit1.Name = "LabelVolumeFlowUnit1"
        Me.LabelVolumeFlowUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelVolumeFlowUnit1.TabIndex = 34
        Me.LabelVolumeFlowUnit1.Text = "Label1"
        '
        'LabelNormVolumeFlowUnit1
        '
        Me.LabelNormVolumeFlowUnit1.Location = New System.Drawing.Point(316, 41)
        Me.LabelNormVolumeFlowUnit1.Name = "LabelNormVolumeFlowUnit1"
        Me.LabelNormVolumeFlowUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelNormVolumeFlowUnit1.TabIndex = 35
        Me.LabelNormVolumeFlowUnit1.Text = "Label2"
        '
        'LabelMassFlowUnit1
        '
        Me.LabelMassFlowUnit1.Location = New System.Drawing.Point(316, 67)
        Me.LabelMassFlowUnit1.Name = "LabelMassFlowUnit1"
        Me.LabelMassFlowUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelMassFlowUnit1.TabIndex = 36
        Me.LabelMassFlowUnit1.Text = "Label3"
        '
        'LabelPressureUnit1
        '
        Me.LabelPressureUnit1.Location = New System.Drawing.Point(316, 93)
        Me.LabelPressureUnit1.Name = "LabelPressureUnit1"
        Me.LabelPressureUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelPressureUnit1.TabIndex = 37
        Me.LabelPressureUnit1.Text = "Label4"
        '
        'LabelFrequencyUnit1
        '
        Me.LabelFrequencyUnit1.Location = New System.Drawing.Point(316, 119)
        Me.LabelFrequencyUnit1.Name = "LabelFrequencyUnit1"
        Me.LabelFrequencyUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelFrequencyUnit1.TabIndex = 38
        Me.LabelFrequencyUnit1.Text = "Label5"
        '
        'LabelVelocityUnit1
        '
        Me.LabelVelocityUnit1.Location = New System.Drawing.Point(316, 145)
        Me.LabelVelocityUnit1.Name = "LabelVelocityUnit1"
        Me.LabelVelocityUnit1.Size = New System.Drawing.Size(90, 23)
        Me.LabelVelocityUnit1.TabIndex = 39
        Me.LabelVelocityUnit1.Text = "Label6"
        '
        'LabelVolumeFlowUnit2
        '
        Me.LabelVolumeFlowUnit2.Location = New System.Drawing.Point(562, 15)
        Me.LabelVolumeFlowUnit2.Name = "LabelVolumeFlowUnit2"
        Me.LabelVolumeFlowUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelVolumeFlowUnit2.TabIndex = 42
        Me.LabelVolumeFlowUnit2.Text = "Label1"
        '
        'TextBoxVolumeFlowMax
        '
        Me.TextBoxVolumeFlowMax.Location = New System.Drawing.Point(456, 12)
        Me.TextBoxVolumeFlowMax.Name = "TextBoxVolumeFlowMax"
        Me.TextBoxVolumeFlowMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxVolumeFlowMax.TabIndex = 41
        '
        'LabelNormVolumeFlowUnit2
        '
        Me.LabelNormVolumeFlowUnit2.Location = New System.Drawing.Point(562, 41)
        Me.LabelNormVolumeFlowUnit2.Name = "LabelNormVolumeFlowUnit2"
        Me.LabelNormVolumeFlowUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelNormVolumeFlowUnit2.TabIndex = 45
        Me.LabelNormVolumeFlowUnit2.Text = "Label2"
        '
        'TextBoxNormVolumeFlowMax
        '
        Me.TextBoxNormVolumeFlowMax.Location = New System.Drawing.Point(456, 38)
        Me.TextBoxNormVolumeFlowMax.Name = "TextBoxNormVolumeFlowMax"
        Me.TextBoxNormVolumeFlowMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxNormVolumeFlowMax.TabIndex = 44
        '
        'LabelMassFlowUnit2
        '
        Me.LabelMassFlowUnit2.Location = New System.Drawing.Point(562, 64)
        Me.LabelMassFlowUnit2.Name = "LabelMassFlowUnit2"
        Me.LabelMassFlowUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelMassFlowUnit2.TabIndex = 48
        Me.LabelMassFlowUnit2.Text = "Label3"
        '
        'TextBoxMassFlowMax
        '
        Me.TextBoxMassFlowMax.Location = New System.Drawing.Point(456, 64)
        Me.TextBoxMassFlowMax.Name = "TextBoxMassFlowMax"
        Me.TextBoxMassFlowMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxMassFlowMax.TabIndex = 47
        '
        'LabelPressureUnit2
        '
        Me.LabelPressureUnit2.Location = New System.Drawing.Point(562, 93)
        Me.LabelPressureUnit2.Name = "LabelPressureUnit2"
        Me.LabelPressureUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelPressureUnit2.TabIndex = 51
        Me.LabelPressureUnit2.Text = "Label4"
        '
        'TextBoxPressureMax
        '
        Me.TextBoxPressureMax.Location = New System.Drawing.Point(456, 90)
        Me.TextBoxPressureMax.Name = "TextBoxPressureMax"
        Me.TextBoxPressureMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxPressureMax.TabIndex = 50
        '
        'LabelFrequencyUnit2
        '
        Me.LabelFrequencyUnit2.Location = New System.Drawing.Point(562, 119)
        Me.LabelFrequencyUnit2.Name = "LabelFrequencyUnit2"
        Me.LabelFrequencyUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelFrequencyUnit2.TabIndex = 54
        Me.LabelFrequencyUnit2.Text = "Label5"
        '
        'TextBoxFrequencyMax
        '
        Me.TextBoxFrequencyMax.Location = New System.Drawing.Point(456, 116)
        Me.TextBoxFrequencyMax.Name = "TextBoxFrequencyMax"
        Me.TextBoxFrequencyMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxFrequencyMax.TabIndex = 53
        '
        'LabelVelocityUnit2
        '
        Me.LabelVelocityUnit2.Location = New System.Drawing.Point(562, 145)
        Me.LabelVelocityUnit2.Name = "LabelVelocityUnit2"
        Me.LabelVelocityUnit2.Size = New System.Drawing.Size(90, 23)
        Me.LabelVelocityUnit2.TabIndex = 57
        Me.LabelVelocityUnit2.Text = "Label6"
        '
        'TextBoxVelocityMax
        '
        Me.TextBoxVelocityMax.Location = New System.Drawing.Point(456, 142)
        Me.TextBoxVelocityMax.Name = "TextBoxVelocityMax"
        Me.TextBoxVelocityMax.Size = New System.Drawing.Size(100, 20)
        Me.TextBoxVelocityMax.TabIndex = 56
        '
        'LabelMin1
        '
        Me.LabelMin1.Location = New System.Drawing.Point(165, 15)
        Me.LabelMin1.Name = "LabelMin1"
        Me.LabelMin1.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin1.TabIndex = 58
        Me.LabelMin1.Text = "Label1"
        '
        'LabelMin2
        '
        Me.LabelMin2.Location = New System.Drawing.Point(165, 41)
        Me.LabelMin2.Name = "LabelMin2"
        Me.LabelMin2.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin2.TabIndex = 59
        Me.LabelMin2.Text = "Label1"
        '
        'LabelMin3
        '
        Me.LabelMin3.Location = New System.Drawing.Point(165, 67)
        Me.LabelMin3.Name = "LabelMin3"
        Me.LabelMin3.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin3.TabIndex = 60
        Me.LabelMin3.Text = "Label1"
        '
        'LabelMin4
        '
        Me.LabelMin4.Location = New System.Drawing.Point(165, 93)
        Me.LabelMin4.Name = "LabelMin4"
        Me.LabelMin4.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin4.TabIndex = 61
        Me.LabelMin4.Text = "Label1"
        '
        'LabelMin5
        '
        Me.LabelMin5.Location = New System.Drawing.Point(165, 119)
        Me.LabelMin5.Name = "LabelMin5"
        Me.LabelMin5.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin5.TabIndex = 62
        Me.LabelMin5.Text = "Label1"
        '
        'LabelMin6
        '
        Me.LabelMin6.Location = New System.Drawing.Point(165, 145)
        Me.LabelMin6.Name = "LabelMin6"
        Me.LabelMin6.Size = New System.Drawing.Size(39, 13)
        Me.LabelMin6.TabIndex = 63
        Me.LabelMin6.Text = "Label1"
        '
        'LabelMax1
        '
        Me.LabelMax1.Location = New System.Drawing.Point(411, 15)
        Me.LabelMax1.Name = "LabelMax1"
        Me.LabelMax1.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax1.TabIndex = 64
        Me.LabelMax1.Text = "Label1"
        '
        'LabelMax2
        '
        Me.LabelMax2.Location = New System.Drawing.Point(411, 41)
        Me.LabelMax2.Name = "LabelMax2"
        Me.LabelMax2.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax2.TabIndex = 65
        Me.LabelMax2.Text = "Label2"
        '
        'LabelMax3
        '
        Me.LabelMax3.Location = New System.Drawing.Point(411, 67)
        Me.LabelMax3.Name = "LabelMax3"
        Me.LabelMax3.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax3.TabIndex = 66
        Me.LabelMax3.Text = "Label3"
        '
        'LabelMax4
        '
        Me.LabelMax4.Location = New System.Drawing.Point(411, 93)
        Me.LabelMax4.Name = "LabelMax4"
        Me.LabelMax4.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax4.TabIndex = 67
        Me.LabelMax4.Text = "Label4"
        '
        'LabelMax5
        '
        Me.LabelMax5.Location = New System.Drawing.Point(411, 119)
        Me.LabelMax5.Name = "LabelMax5"
        Me.LabelMax5.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax5.TabIndex = 68
        Me.LabelMax5.Text = "Label5"
        '
        'LabelMax6
        '
        Me.LabelMax6.Location = New System.Drawing.Point(411, 145)
        Me.LabelMax6.Name = "LabelMax6"
        Me.LabelMax6.Size = New System.Drawing.Size(39, 13)
        Me.LabelMax6.TabIndex = 69
        Me.LabelMax6.Text = "Label6"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.LabelVolumeFlow)
        Me.Panel3.Controls.Add(Me.LabelMax6)
        Me.Panel3.Controls.Add(Me.LabelNormVolumeFlow)
        Me.Panel3.Controls.Add(Me.LabelMax5)
        Me.Panel3.Controls.Add(Me.LabelMassFlow)
        Me.Panel3.Controls.Add(Me.LabelMax4)
        Me.Panel3.Controls.Add(Me.LabelPressure)
        Me.Panel3.Controls.Add(Me.LabelMax3)
        Me.Panel3.Controls.Add(Me.LabelFrequency)
        Me.Panel3.Controls.Add(Me.LabelMax2)
        Me.Panel3.Controls.Add(Me.LabelVelocity)
        Me.Panel3.Controls.Add(Me.LabelMax1)
        Me.Panel3.Controls.Add(Me.TextBoxVolumeFlowMin)
        Me.Panel3.Controls.Add(Me.LabelMin6)
        Me.Panel3.Controls.Add(Me.TextBoxNormVolumeFlowMin)
        Me.Panel3.Controls.Add(Me.LabelMin5)
        Me.Panel3.Controls.Add(Me.TextBoxMassFlowMin)
        Me.Panel3.Controls.Add(Me.LabelMin4)
        Me.Panel3.Controls.Add(Me.TextBoxPressureMin)
        Me.Panel3.Controls.Add(Me.LabelMin3)
        Me.Panel3.Controls.Add(Me.TextBoxFrequencyMin)
        Me.Panel3.Controls.Add(Me.LabelMin2)
        Me.Panel3.Controls.Add(Me.TextBoxVelocityMin)
        Me.Panel3.Controls.Add(Me.LabelMin1)
        Me.Panel3.Controls.Add(Me.LabelVolumeFlowUnit1)
        Me.Panel3.Controls.Add(Me.LabelVelocityUnit2)
        Me.Panel3.Controls.Add(Me.LabelNormVolumeFlowUnit1)
        Me.Panel3.Controls.Add(Me.TextBoxVelocityMax)
        Me.Panel3.Controls.Add(Me.LabelMassFlowUnit1)
        Me.Panel3.Controls.Add(Me.LabelFrequencyUnit2)
        Me.Panel3.Controls.Add(Me.LabelPressureUnit1)
        Me.Panel3.Controls.Add(Me.TextBoxFrequencyMax)
        Me.Panel3.Controls.Add(Me.LabelFrequencyUnit1)
        Me.Panel3.Controls.Add(Me.LabelPressureUnit2)
        Me.Panel3.Controls.Add(Me.LabelVelocityUnit1)
        Me.Panel3.Controls.Add(Me.TextBoxPressureMax)
        Me.Panel3.Controls.Add(Me.TextBoxVolumeFlowMax)
        Me.Panel3.Controls.Add(Me.LabelMassFlowUnit2)
        Me.Panel3.Controls.Add(Me.LabelVolumeFlowUnit2)
        Me.Panel3.Controls.Add(Me.TextBoxMassFlowMax)
        Me.Panel3.Controls.Add(Me.TextBoxNormVolumeFlowMax)
        Me.Panel3.Controls.Add(Me.LabelNormVolumeFlowUnit2)
        Me.Panel3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Panel3.Location = New System.Drawing.Point(380, 210)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(661, 275)
        Me.Panel3.TabIndex = 70
        '
        'LabelParameterRangesHeadline
        '
        Me.LabelParameterRangesHeadline.Location = New System.Drawing.Point(377, 193)
        Me.LabelParameterRangesHeadline.Name = "LabelParameterRangesHeadline"
        Me.LabelParameterRangesHeadline.Size = New System.Drawing.Size(664, 28)
        Me.LabelParameterRangesHeadline.TabIndex = 71
        Me.LabelParameterRangesHeadline.Text = "Label1"
        '
        'ClusterChecks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(500, 590)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.LabelParameterRangesHeadline)
        Me.Controls.Add(Me.ButtonRefresh)
        Me.Controls.Add(Me.ListBoxParametersToCheck)
        Me.Controls.Add(Me.LabelParametersToCheck)
        Me.Controls.Add(Me.TextBoxClusterNumber)
        Me.Controls.Add(Me.LabelClusterNumber)
        Me.Controls.Add(Me.TextBoxClusterFailurePresent)
        Me.Controls.Add(Me.LabelClusterFailurePresent)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ClusterChecks"
        Me.Size = New System.Drawing.Size(1053, 590)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LabelHeadline As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelClusterFailurePresent As System.Windows.Forms.Label
    Friend WithEvents TextBoxClusterFailurePresent As System.Windows.Forms.TextBox
    Friend WithEvents LabelClusterNumber As System.Windows.Forms.Label
    Friend WithEvents TextBoxClusterNumber As System.Windows.Forms.TextBox
    Friend WithEvents LabelParametersToCheck As System.Windows.Forms.Label
    Friend WithEvents ListBoxParametersToCheck As System.Windows.Forms.ListBox
    Friend WithEvents ButtonRefresh As System.Windows.Forms.Button
    Friend WithEvents LabelVolumeFlow As System.Windows.Forms.Label
    Friend WithEvents LabelNormVolumeFlow As System.Windows.Forms.Label
    Friend WithEvents LabelMassFlow As System.Windows.Forms.Label
    Friend WithEvents LabelPressure As System.Windows.Forms.Label
    Friend WithEvents LabelFrequency As System.Windows.Forms.Label
    Friend WithEvents LabelVelocity As System.Windows.Forms.Label
    Friend WithEvents TextBoxVolumeFlowMin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxNormVolumeFlowMin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMassFlowMin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPressureMin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFrequencyMin As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxVelocityMin As System.Windows.Forms.TextBox
    Friend WithEvents LabelVolumeFlowUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelNormVolumeFlowUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelMassFlowUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelPressureUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelFrequencyUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelVelocityUnit1 As System.Windows.Forms.Label
    Friend WithEvents LabelVolumeFlowUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxVolumeFlowMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelNormVolumeFlowUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNormVolumeFlowMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelMassFlowUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxMassFlowMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelPressureUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxPressureMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelFrequencyUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxFrequencyMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelVelocityUnit2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxVelocityMax As System.Windows.Forms.TextBox
    Friend WithEvents LabelMin1 As System.Windows.Forms.Label
    Friend WithEvents LabelMin2 As System.Windows.Forms.Label
    Friend WithEvents LabelMin3 As System.Windows.Forms.Label
    Friend WithEvents LabelMin4 As System.Windows.Forms.Label
    Friend WithEvents LabelMin5 As System.Windows.Forms.Label
    Friend WithEvents LabelMin6 As System.Windows.Forms.Label
    Friend WithEvents LabelMax1 As System.Windows.Forms.Label
    Friend WithEvents LabelMax2 As System.Windows.Forms.Label
    Friend WithEvents LabelMax3 As System.Windows.Forms.Label
    Friend WithEvents LabelMax4 As System.Windows.Forms.Label
    Friend WithEvents LabelMax5 As System.Windows.Forms.Label
    Friend WithEvents LabelMax6 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents LabelParameterRangesHeadline As System.Windows.Forms.Label

End Class
End Namespace
