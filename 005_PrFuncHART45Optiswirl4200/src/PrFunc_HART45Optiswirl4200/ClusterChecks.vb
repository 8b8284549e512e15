' Shows whether the device reports a cluster failure, the parameters listed for that cluster, and
' the min/max ranges of six device variables. The constructor binds its function arguments by
' position. The first seven are at fixed indexes, and the range arguments sit at offsets from a
' "DEVICE_VARIABLE_RANGES_START" marker. It then translates the labels and starts a device read if
' communication is available. A small state machine controls when reads may start: initially,
' after a reconnect, or from the refresh button while waiting for user input. The
' finished-transactions handler displays the results and returns to waiting. The parameter list
' for a cluster is found by scanning the argument array between cluster marker strings.
Namespace PrFunc_HART45Optiswirl4200
Public Class ClusterChecks
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' Binds no arguments and starts no device read, so m_Arguments and m_ArgumentsForRange stay
    ''' unset after this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Translator.AddDictionaryFile("DTMDataModel")
        InitializeParameter()
        InitializeParameterRange()

        'Translate into actual language
        Me.SetLanguage(Me.AppEnvironment.Language)
        ' Argument 5 is the same entry later bound to m_ShowClusterName. Only the exact string
        ' "True" shows the failure row; any other value hides it.
        If (a_args(5).Value = "True") Then
            LabelClusterFailurePresent.Visible = True
            TextBoxClusterFailurePresent.Visible = True
        Else
            LabelClusterFailurePresent.Visible = False
            TextBoxClusterFailurePresent.Visible = False
        End If
        ' With no communication object the control is disabled and marked NotConnected, and no
        ' read is issued. The UpdateDataToExternalControlFinished handler at the end of the class
        ' restarts the initial read once the environment has communication.
        If Me.ICommunication Is Nothing Then
            m_MyState = MyState.NotConnected
            Me.Enabled = False
            a_env.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If
        Me.Enabled = True

        'Initialize state and transactions
        m_MyState = MyState.InitialReadingCluster
        ' The read only starts here; its results are displayed when CommTransactionsFinished
        ' fires.
        ReadInitialValues(a_args)
    End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
    End Sub

    ''' <summary>
    ''' Each label's text is looked up with the Value of its bound argument as the dictionary key.
    ''' All six min labels share one key, and so do all six max labels.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        LabelHeadline.Text = Translator.GetEntry(m_Arguments.m_LabelHeadline.Value)

        LabelClusterFailurePresent.Text = Translator.GetEntry(m_Arguments.m_LabelCluster.Value)
        LabelClusterNumber.Text = Translator.GetEntry(m_Arguments.m_LabelClusterNumber.Value)
        LabelParametersToCheck.Text = Translator.GetEntry(m_Arguments.m_LabelParametersToCheck.Value)
        ButtonRefresh.Text = Translator.GetEntry(m_Arguments.m_ButtonRead.Value)

        ' The yes/no texts are cached so the finished-transactions handler can fill the failure
        ' text box. They stay Nothing until SetLanguage has run once.
        yesJA_Txt = Translator.GetEntry(TEXT_YES)
        noNein_Txt = Translator.GetEntry(TEXT_NO)

        LabelParameterRangesHeadline.Text = Translator.GetEntry(m_ArgumentsForRange.m_Headline.Value)
        LabelMin1.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMin2.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMin3.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMin4.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMin5.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMin6.Text = Translator.GetEntry(m_ArgumentsForRange.m_MinText.Value)
        LabelMax1.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelMax2.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelMax3.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelMax4.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelMax5.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelMax6.Text = Translator.GetEntry(m_ArgumentsForRange.m_MaxText.Value)
        LabelVolumeFlow.Text = Translator.GetEntry(m_ArgumentsForRange.m_VolumeFlowText.Value)
        LabelNormVolumeFlow.Text = Translator.GetEntry(m_ArgumentsForRange.m_NormVolumeFlowText.Value)
        LabelMassFlow.Text = Translator.GetEntry(m_ArgumentsForRange.m_MassFlowText.Value)
        LabelPressure.Text = Translator.GetEntry(m_ArgumentsForRange.m_PressureText.Value)
        LabelFrequency.Text = Translator.GetEntry(m_ArgumentsForRange.m_FrequencyText.Value)
        LabelVelocity.Text = Translator.GetEntry(m_ArgumentsForRange.m_VelocityText.Value)

    End Sub

    'Define a structure with a default argument definition of the control
    Private Structure ArgData

        ''' <summary>
        ''' Holds the seven arguments at fixed positions 0 to 6, in the order assigned by
        ''' InitializeParameter.
        ''' </summary>
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelCluster As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelClusterNumber As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelParametersToCheck As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ButtonRead As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ClusterParameter As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ShowClusterName As IKS.DTM.PrivateFunctions.IFunctionArgument

    End Structure
    ''' <summary>
    ''' Holds the range arguments. Frequency and velocity have no unit entry, so their unit labels
    ''' are filled with fixed strings instead.
    ''' </summary>
    Private Structure ArgDataRange
        Public m_Headline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MinText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MaxText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VolumeFlowText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VolumeFlowUnit As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VolumeFlowMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VolumeFlowMax As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_NormVolumeFlowText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_NormVolumeFlowUnit As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_NormVolumeFlowMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_NormVolumeFlowMax As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MassFlowText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MassFlowUnit As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MassFlowMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_MassFlowMax As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_PressureText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_PressureUnit As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_PressureMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_PressureMax As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_FrequencyText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_FrequencyMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_FrequencyMax As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VelocityText As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VelocityMin As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_VelocityMax As IKS.DTM.PrivateFunctions.IFunctionArgument

    End Structure
    ''' <summary>
    ''' These are offsets added to the index of the range marker. For example, if the marker is at
    ''' index 40, the headline is at 41 and the velocity max is at 65. The argument array must
    ''' therefore hold at least 25 entries after the marker.
    ''' </summary>
    Private Const RANGE_HEADLINE_INDEX As Integer = 1
    Private Const MIN_TEXT_INDEX As Integer = 2
    Private Const MAX_TEXT_INDEX As Integer = 3
    Private Const VOLUME_FLOW_TEXT_INDEX As Integer = 4
    Private Const VOLUME_FLOW_UNIT_INDEX As Integer = 5
    Private Const VOLUME_FLOW_MIN_INDEX As Integer = 6
    Private Const VOLUME_FLOW_MAX_INDEX As Integer = 7
    Private Const NORM_VOLUME_FLOW_TEXT_INDEX As Integer = 8
    Private Const NORM_VOLUME_FLOW_UNIT_INDEX As Integer = 9
    Private Const NORM_VOLUME_FLOW_MIN_INDEX As Integer = 10
    Private Const NORM_VOLUME_FLOW_MAX_INDEX As Integer = 11
    Private Const MASS_FLOW_TEXT_INDEX As Integer = 12
    Private Const MASS_FLOW_UNIT_INDEX As Integer = 13
    Private Const MASS_FLOW_MIN_INDEX As Integer = 14
    Private Const MASS_FLOW_MAX_INDEX As Integer = 15
    Private Const PRESSURE_TEXT_INDEX As Integer = 16
    Private Const PRESSURE_UNIT_INDEX As Integer = 17
    Private Const PRESSURE_MIN_INDEX As Integer = 18
    Private Const PRESSURE_MAX_INDEX As Integer = 19
    Private Const FREQUENCY_TEXT_INDEX As Integer = 20
    Private Const FREQUENCY_MIN_INDEX As Integer = 21
    Private Const FREQUENCY_MAX_INDEX As Integer = 22
    Private Const VELOCITY_TEXT_INDEX As Integer = 23
    Private Const VELOCITY_MIN_INDEX As Integer = 24
    Private Const VELOCITY_MAX_INDEX As Integer = 25
    ''' <summary>
    ''' NotConnected blocks reads until a reconnect. The two reading states let
    ''' CommTransactionsFinished display results. WaitingForUserInput is the only state in which the
    ''' refresh button starts a read.
    ''' </summary>
    Private Enum MyState
        NotConnected = 0
        InitialReadingCluster = 1
        WaitingForUserInput = 2
        ReReadingCluster = 3
    End Enum
    Private m_MyState As MyState
    Private m_Arguments As ArgData
    Private m_ArgumentsForRange As ArgDataRange

    Private Const TEXT_YES = "TXT_CLUSTER_CHECK_YES"
    Private yesJA_Txt As String

    Private Const TEXT_NO = "TXT_CLUSTER_CHECK_NO"
    Private noNein_Txt As String
    Private Sub InitializeParameterRange()
        ' Every range argument is taken relative to the marker's position, so range entries can
        ' move in the argument list as long as their order after the marker stays the same.
        Dim startIndex As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, "DEVICE_VARIABLE_RANGES_START")

        m_ArgumentsForRange.m_Headline = FunctionArguments(startIndex + RANGE_HEADLINE_INDEX)
        m_ArgumentsForRange.m_MinText = FunctionArguments(startIndex + MIN_TEXT_INDEX)
        m_ArgumentsForRange.m_MaxText = FunctionArguments(startIndex + MAX_TEXT_INDEX)
        m_ArgumentsForRange.m_VolumeFlowText = FunctionArguments(startIndex + VOLUME_FLOW_TEXT_INDEX)
        m_ArgumentsForRange.m_VolumeFlowUnit = FunctionArguments(startIndex + VOLUME_FLOW_UNIT_INDEX)
        m_ArgumentsForRange.m_VolumeFlowMin = FunctionArguments(startIndex + VOLUME_FLOW_MIN_INDEX)
        m_ArgumentsForRange.m_VolumeFlowMax = FunctionArguments(startIndex + VOLUME_FLOW_MAX_INDEX)
        m_ArgumentsForRange.m_NormVolumeFlowText = FunctionArguments(startIndex + NORM_VOLUME_FLOW_TEXT_INDEX)
        m_ArgumentsForRange.m_NormVolumeFlowUnit = FunctionArguments(startIndex + NORM_VOLUME_FLOW_UNIT_INDEX)
        m_ArgumentsForRange.m_NormVolumeFlowMin = FunctionArguments(startIndex + NORM_VOLUME_FLOW_MIN_INDEX)
        m_ArgumentsForRange.m_NormVolumeFlowMax = FunctionArguments(startIndex + NORM_VOLUME_FLOW_MAX_INDEX)
        m_ArgumentsForRange.m_MassFlowText = FunctionArguments(startIndex + MASS_FLOW_TEXT_INDEX)
        m_ArgumentsForRange.m_MassFlowUnit = FunctionArguments(startIndex + MASS_FLOW_UNIT_INDEX)
        m_ArgumentsForRange.m_MassFlowMin = FunctionArguments(startIndex + MASS_FLOW_MIN_INDEX)
        m_ArgumentsForRange.m_MassFlowMax = FunctionArguments(startIndex + MASS_FLOW_MAX_INDEX)
        m_ArgumentsForRange.m_PressureText = FunctionArguments(startIndex + PRESSURE_TEXT_INDEX)
        m_ArgumentsForRange.m_PressureUnit = FunctionArguments(startIndex + PRESSURE_UNIT_INDEX)
        m_ArgumentsForRange.m_PressureMin = FunctionArguments(startIndex + PRESSURE_MIN_INDEX)
        m_ArgumentsForRange.m_PressureMax = FunctionArguments(startIndex + PRESSURE_MAX_INDEX)
        m_ArgumentsForRange.m_FrequencyText = FunctionArguments(startIndex + FREQUENCY_TEXT_INDEX)
        m_ArgumentsForRange.m_FrequencyMin = FunctionArguments(startIndex + FREQUENCY_MIN_INDEX)
        m_ArgumentsForRange.m_FrequencyMax = FunctionArguments(startIndex + FREQUENCY_MAX_INDEX)
        m_ArgumentsForRange.m_VelocityText = FunctionArguments(startIndex + VELOCITY_TEXT_INDEX)
        m_ArgumentsForRange.m_VelocityMin = FunctionArguments(startIndex + VELOCITY_MIN_INDEX)
        m_ArgumentsForRange.m_VelocityMax = FunctionArguments(startIndex + VELOCITY_MAX_INDEX)

    End Sub
    ''' <summary>
    ''' Called only after a read completes, so the boxes show the values just fetched.
    ''' Double.ToString() formats with the current culture, which affects the decimal separator.
    ''' </summary>
    Private Sub setRanges()
        TextBoxVolumeFlowMin.Text = m_ArgumentsForRange.m_VolumeFlowMin.DoubleValue.ToString()
        TextBoxVolumeFlowMax.Text = m_ArgumentsForRange.m_VolumeFlowMax.DoubleValue.ToString()
        TextBoxNormVolumeFlowMin.Text = m_ArgumentsForRange.m_NormVolumeFlowMin.DoubleValue.ToString()
        TextBoxNormVolumeFlowMax.Text = m_ArgumentsForRange.m_NormVolumeFlowMax.DoubleValue.ToString()
        TextBoxMassFlowMin.Text = m_ArgumentsForRange.m_MassFlowMin.DoubleValue.ToString()
        TextBoxMassFlowMax.Text = m_ArgumentsForRange.m_MassFlowMax.DoubleValue.ToString()
        TextBoxPressureMin.Text = m_ArgumentsForRange.m_PressureMin.DoubleValue.ToString()
        TextBoxPressureMax.Text = m_ArgumentsForRange.m_PressureMax.DoubleValue.ToString()

        TextBoxFrequencyMin.Text = m_ArgumentsForRange.m_FrequencyMin.DoubleValue.ToString()
        TextBoxFrequencyMax.Text = m_ArgumentsForRange.m_FrequencyMax.DoubleValue.ToString()
        TextBoxVelocityMin.Text = m_ArgumentsForRange.m_VelocityMin.DoubleValue.ToString()
        TextBoxVelocityMax.Text = m_ArgumentsForRange.m_VelocityMax.DoubleValue.ToString()

    End Sub

    Private Sub InitializeParameter()
        'set background colours of groupboxes
        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        'Add new argument definitions for every argument (translation, size, color, ...)
        m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        m_Arguments.m_LabelCluster = Me.FunctionArguments(1)
        m_Arguments.m_LabelClusterNumber = Me.FunctionArguments(2)
        m_Arguments.m_LabelParametersToCheck = Me.FunctionArguments(3)
        m_Arguments.m_ButtonRead = Me.FunctionArguments(4)
        m_Arguments.m_ShowClusterName = Me.FunctionArguments(5)
        m_Arguments.m_ClusterParameter = Me.FunctionArguments(6)
    End Sub
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)
        ' The marker index is recomputed from FunctionArguments but applied to a_args. Both
        ' callers pass an array with the same layout.
        Dim startIndex As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, "DEVICE_VARIABLE_RANGES_START")
        m_MyState = MyState.InitialReadingCluster

        'Read device values
        Dim ReadData(16) As IKS.DTM.PrivateFunctions.IFunctionArgument
        ReadData(0) = a_args(6) ' cluster
        ReadData(1) = a_args(startIndex + VOLUME_FLOW_UNIT_INDEX)
        ReadData(2) = a_args(startIndex + VOLUME_FLOW_MIN_INDEX)
        ReadData(3) = a_args(startIndex + VOLUME_FLOW_MAX_INDEX)
        ReadData(4) = a_args(startIndex + NORM_VOLUME_FLOW_UNIT_INDEX)
        ReadData(5) = a_args(startIndex + NORM_VOLUME_FLOW_MIN_INDEX)
        ReadData(6) = a_args(startIndex + NORM_VOLUME_FLOW_MAX_INDEX)
        ReadData(7) = a_args(startIndex + MASS_FLOW_UNIT_INDEX)
        ReadData(8) = a_args(startIndex + MASS_FLOW_MIN_INDEX)
        ReadData(9) = a_args(startIndex + MASS_FLOW_MAX_INDEX)
        ReadData(10) = a_args(startIndex + PRESSURE_UNIT_INDEX)
        ReadData(11) = a_args(startIndex + PRESSURE_MIN_INDEX)
        ReadData(12) = a_args(startIndex + PRESSURE_MAX_INDEX)
        ReadData(13) = a_args(startIndex + FREQUENCY_MIN_INDEX)
        ReadData(14) = a_args(startIndex + FREQUENCY_MAX_INDEX)
        ReadData(15) = a_args(startIndex + VELOCITY_MIN_INDEX)
        ReadData(16) = a_args(startIndex + VELOCITY_MAX_INDEX)

        ReadFromDevice(ReadData)

    End Sub
    ''' <summary>
    ''' Finds the block for clusterNumber_ and lists its parameters. Each block starts with
    ''' CLUSTER_CHECK_START or NEXT_CLUSTER, followed by the cluster number, two further entries,
    ''' and then the parameter entries. The scan stops at CLUSTER_CHECK_END. If no block matches,
    ''' the list stays empty.
    ''' </summary>
    Public Sub DealWithCluster(ByVal clusterNumber_ As String)
        Dim foundCluster As Boolean = False
        Dim i As Integer = SimpleHelpFunctions.ArgIndex(Me.FunctionArguments, "CLUSTER_CHECK_START")

        ' The text box always shows the cluster parameter's value, whatever clusterNumber_ is.
        TextBoxClusterNumber.Text = m_Arguments.m_ClusterParameter.Value
        ListBoxParametersToCheck.Items.Clear()

        ' Matching is a plain string comparison, so "05" does not match a block numbered "5".
        ' Example: with the entries [CLUSTER_CHECK_START, "3", a, b, P1, NEXT_CLUSTER, "5", a, b,
        ' P3, CLUSTER_CHECK_END] and cluster "5", the match happens at NEXT_CLUSTER, and only P3
        ' is listed.
        While (i < Me.FunctionArguments.Length AndAlso Me.FunctionArguments(i).Value <> "CLUSTER_CHECK_END")

            If ((Me.FunctionArguments(i).Value = "NEXT_CLUSTER" Or Me.FunctionArguments(i).Value = "CLUSTER_CHECK_START") And (clusterNumber_ = Me.FunctionArguments(i + 1).Value)) Then

                foundCluster = True
                ' Skips the marker, the cluster number and the two entries after it, so i lands on
                ' the first parameter.
                i = i + 4
                ListBoxParametersToCheck.Items.Clear()
                While Not (Me.FunctionArguments(i).Value = "NEXT_CLUSTER") And Not (Me.FunctionArguments(i).Value = "CLUSTER_CHECK_END")
                    ' The list shows each parameter's HelpID and Name, not its Value.
                    ListBoxParametersToCheck.Items.Add(Me.FunctionArguments(i).HelpID & "  " & Me.FunctionArguments(i).Name)
                    i = i + 1
                End While
                ' Resumes the outer loop on the marker that stopped the inner loop. A NEXT_CLUSTER
                ' marker is then tested against the number again, and CLUSTER_CHECK_END ends the
                ' scan.
                Continue While
            End If
            i = i + 1
        End While

    End Sub


    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        ' The update event is raised on every completion, before the state check. Outside the two
        ' reading states nothing else happens.
        Me.RaiseUpdateDataEvent()

        If (m_MyState = MyState.InitialReadingCluster Or m_MyState = MyState.ReReadingCluster) Then
            setRanges()

            ' A cluster value of 0 means no failure, so the list is cleared and "no" is shown. Any
            ' other value shows "yes" and lists that cluster's parameters.
            If (m_Arguments.m_ClusterParameter.IntValue = 0) Then
                TextBoxClusterNumber.Text = m_Arguments.m_ClusterParameter.Value
                TextBoxClusterFailurePresent.Text = noNein_Txt
                ListBoxParametersToCheck.Items.Clear()
            Else
                TextBoxClusterFailurePresent.Text = yesJA_Txt
                DealWithCluster(m_Arguments.m_ClusterParameter.Value)

            End If

            ' Returning to WaitingForUserInput re-enables the refresh button's read path.
            m_MyState = MyState.WaitingForUserInput
            Exit Sub
        End If

    End Sub
    'This event is raised when user input is done
    Private Sub UserControlLoop_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        ' Rebuilds the parameter list and refreshes the unit labels from the units' display values
        ' whenever external data updates finish. Frequency and velocity use fixed unit strings.
        DealWithCluster(m_Arguments.m_ClusterParameter.Value)
        LabelVolumeFlowUnit1.Text = m_ArgumentsForRange.m_VolumeFlowUnit.DisplayValue
        LabelVolumeFlowUnit2.Text = m_ArgumentsForRange.m_VolumeFlowUnit.DisplayValue

        LabelNormVolumeFlowUnit1.Text = m_ArgumentsForRange.m_NormVolumeFlowUnit.DisplayValue
        LabelNormVolumeFlowUnit2.Text = m_ArgumentsForRange.m_NormVolumeFlowUnit.DisplayValue

        LabelMassFlowUnit1.Text = m_ArgumentsForRange.m_MassFlowUnit.DisplayValue
        LabelMassFlowUnit2.Text = m_ArgumentsForRange.m_MassFlowUnit.DisplayValue

        LabelPressureUnit1.Text = m_ArgumentsForRange.m_PressureUnit.DisplayValue
        LabelPressureUnit2.Text = m_ArgumentsForRange.m_PressureUnit.DisplayValue

        LabelFrequencyUnit1.Text = "Hz"
        LabelFrequencyUnit2.Text = "Hz"
        LabelVelocityUnit1.Text = "m/s"
        LabelVelocityUnit2.Text = "m/s"
    End Sub

    Private Sub ButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonRefresh.Click

        ' Clicks are ignored while a read is running or while not connected, because only
        ' WaitingForUserInput lets a new read start.
        If (m_MyState = MyState.WaitingForUserInput) Then
            m_MyState = MyState.ReReadingCluster
            Dim ReadData(16) As IKS.DTM.PrivateFunctions.IFunctionArgument
            ' These are the same 17 arguments, in the same order, as in ReadInitialValues, taken
            ' from the bound fields instead of the argument array.
            ReadData(0) = m_Arguments.m_ClusterParameter
            ReadData(1) = m_ArgumentsForRange.m_VolumeFlowUnit
            ReadData(2) = m_ArgumentsForRange.m_VolumeFlowMin
            ReadData(3) = m_ArgumentsForRange.m_VolumeFlowMax
            ReadData(4) = m_ArgumentsForRange.m_NormVolumeFlowUnit
            ReadData(5) = m_ArgumentsForRange.m_NormVolumeFlowMin
            ReadData(6) = m_ArgumentsForRange.m_NormVolumeFlowMax
            ReadData(7) = m_ArgumentsForRange.m_MassFlowUnit
            ReadData(8) = m_ArgumentsForRange.m_MassFlowMin
            ReadData(9) = m_ArgumentsForRange.m_MassFlowMax
            ReadData(10) = m_ArgumentsForRange.m_PressureUnit
            ReadData(11) = m_ArgumentsForRange.m_PressureMin
            ReadData(12) = m_ArgumentsForRange.m_PressureMax
            ReadData(13) = m_ArgumentsForRange.m_FrequencyMin
            ReadData(14) = m_ArgumentsForRange.m_FrequencyMax
            ReadData(15) = m_ArgumentsForRange.m_VelocityMin
            ReadData(16) = m_ArgumentsForRange.m_VelocityMax

            ReadFromDevice(ReadData)
        End If

    End Sub

    ''' <summary>
    ''' Shows a connection message, then returns to WaitingForUserInput so the user can retry with
    ''' the refresh button. The displayed values stay as they were before the failed read.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        Dim msgTxt As String
        Dim msgCap As String
        msgTxt = Me.Translator.GetEntry("TEXT_MSG_NO_CONNECTION")
        msgCap = Me.Translator.GetEntry("TXT_CPT_CONNECTION_NOT_ESTABLISHED")
        Dim iReturn As DialogResult = Me.AppEnvironment.ShowMessage(msgTxt, msgCap, MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
        m_MyState = MyState.WaitingForUserInput
    End Sub

    ''' <summary>
    ''' Disables the control while the environment has no communication. When communication is
    ''' present and the control is still NotConnected, it starts the initial read that the
    ''' constructor skipped.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
            Return
        End If
        Me.Enabled = True

        If (m_MyState = MyState.NotConnected) Then
            'Initialize state and transactions
            m_MyState = MyState.InitialReadingCluster
            ReadInitialValues(Me.FunctionArguments)
        End If

    End Sub

End Class
End Namespace
