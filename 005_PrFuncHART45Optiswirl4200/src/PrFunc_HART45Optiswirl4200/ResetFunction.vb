Imports IKS.DTM.PrivateFunctions
Imports PrFunc_HART45Optiswirl4200.PrFunc_HART45Optiswirl4200.ResetFunction


Namespace PrFunc_HART45Optiswirl4200


    ''' <summary>
    ''' Plug-in page that resets the device in phases: open device-control communication, write the
    ''' reset function code, optionally wait, then close the communication. The button stays
    ''' disabled from the start of a run until SetStateToInitial runs again.
    ''' </summary>
    <CLSCompliant(False)> Public Class ResetFunction
        Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling


        ''' <summary>
        ''' Phases of one reset run. Each communication event is handled according to the phase it
        ''' arrives in.
        ''' </summary>
        Private Enum MyState
            Initial
            SetupCommunication
            PerformingResetFunction
            AbortCommunication
        End Enum

        ''' <summary>
        ''' Holds the references taken from FunctionArguments 0 to 10, in that fixed order. Values
        ''' written through these fields, such as IntValue in PerformResetFunction, go into the same
        ''' argument objects that are later passed to the device-control calls.
        ''' </summary>
        Private Structure ArgData
            Public headLine As IFunctionArgument
            Public functionScope As IFunctionArgument
            Public functionChannel As IFunctionArgument
            Public functionCode As IFunctionArgument
            Public functionStep As IFunctionArgument
            Public functionState As IFunctionArgument
            Public functionTime As IFunctionArgument
            Public functionLabel As IFunctionArgument
            Public functionButton As IFunctionArgument
            Public functionCodeValue As IFunctionArgument
            Public doWaiting As IFunctionArgument
        End Structure

        Private m_MyState As MyState
        Private m_ArgData As ArgData
        Private m_Functions As Collection
        Private m_TextWaitingForDevice As String

        Private m_LabelOverallProgress As Label
        Private m_Progressbar As ProgressBar

        ' The translation identifier for the text 'Overall Progress' as well as this text.
        Private Const TRANSLATION_ID_OVERALL_PROGRESS As String = "TXT_OVERALL_PROGRESS"
#Region "Constant definitions"
        ' Define positions for the controls
        ' The label taking the headline of the function
        Private Const LABEL_HEADLINE_POSITION_START_X As Integer = 10
        Private Const LABEL_HEADLINE_POSITION_START_Y As Integer = 10
        Private Const LABEL_HEADLINE_SIZE_X As Integer = 200
        Private Const LABEL_HEADLINE_SIZE_Y As Integer = 16

        ' ' The label taking the text 'Overall Progress'
        Private Const LABEL_OVERALL_PROGRESS_POSITION_X As Integer = 10
        Private Const LABEL_OVERALL_PROGRESS_POSITION_Y As Integer = 13
        Private Const LABEL_OVERALL_PROGRESS_SIZE_X As Integer = 150
        Private Const LABEL_OVERALL_PROGRESS_SIZE_Y As Integer = 16

        ' ' This constants define the progressbar's position and size.
        Private Const PROGRESSBAR_POSITION_X As Integer = 10
        Private Const PROGRESSBAR_POSITION_Y As Integer = 13
        Private Const PROGRESSBAR_SIZE_X As Integer = 600
        Private Const PROGRESSBAR_SIZY_Y As Integer = 16

        ' The label taking the name of the function
        Private Const LABEL_FUNCTION_POSITION_START_X As Integer = 10
        Private Const Label_FUNCTION_SIZE_X As Integer = 200
        Private Const Label_FUNCTION_SIZE_Y As Integer = 16

        ' The textbox taking the function data (if any )
        Private Const TEXTBOX_POSITION_START_X As Integer = 230
        Private Const TEXTBOX_Size_X As Integer = 93
        Private Const TEXTBOX_Size_Y As Integer = 20

        ' The label taking the Units of the function data (if any)
        Private Const LABEL_UNITS_POSITION_START_X As Integer = 330
        Private Const LABEL_UNITS_SIZE_X As Integer = 40
        Private Const LABEL_UNITS_SIZE_Y As Integer = 16

        ' The button to actually perform the function
        Private Const BUTTON_EXCECUTE_POSITION_START_X As Integer = 400
        Private Const BUTTON_EXCECUTE_SIZE_X As Integer = 130
        Private Const BUTTON_EXCECUTE_SIZE_Y As Integer = 20

        ' Define the start y position of the group of functions to perform
        Private Const FUNCTION_ARRAY_START_Y As Integer = 65
        Private Const FUNCTION_ARRAY_GAP_X As Integer = 28

#End Region


        ''' <summary>
        ''' InitializeParameter does not run here, so m_ArgData and the progress controls stay unset
        ''' and SetLanguage cannot be used on such an instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            m_Functions = New Collection()
            InitializeComponent()
        End Sub

        Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
            MyBase.New(a_args, a_env)
            ' InitializeComponent() is hier erforderlich.
            m_Functions = New Collection()
            InitializeComponent()
            ' Must run before SetLanguage, which reads m_ArgData and m_LabelOverallProgress.
            InitializeParameter()
            ' Translation 
            Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            Translator.AddDictionaryFile("DTMDataModel")
            ' The dictionaries are added before this call so the texts set in SetLanguage resolve
            ' from both.
            SetLanguage(AppEnvironment.Language)
        End Sub
        Private Sub InitializeParameter()
            '----------------------------------------------------------------------------
            '**[VDP PlgIn ERS-4]
            '   It is strongly recomended to set the backcolor for the two panels in order
            '   to match to the JALDETO style guide (exception see below)
            '----------------------------------------------------------------------------
            Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
            Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
            '----------------------------------------------------------------------------

            m_MyState = MyState.Initial
            m_Functions = New Collection()
            ' FunctionArguments must hold at least 11 entries. The index is the only link between
            ' an argument and its role.
            m_ArgData.headLine = FunctionArguments(0)
            m_ArgData.functionScope = FunctionArguments(1)
            m_ArgData.functionChannel = FunctionArguments(2)
            m_ArgData.functionCode = FunctionArguments(3)
            m_ArgData.functionStep = FunctionArguments(4)
            m_ArgData.functionState = FunctionArguments(5)
            m_ArgData.functionTime = FunctionArguments(6)
            m_ArgData.functionLabel = FunctionArguments(7)
            m_ArgData.functionButton = FunctionArguments(8)
            m_ArgData.functionCodeValue = FunctionArguments(9)
            m_ArgData.doWaiting = FunctionArguments(10)


            m_LabelOverallProgress = New Label()
            m_LabelOverallProgress.AutoSize = False
            ' Shares its position with the progress bar below. The bar is hidden except while a
            ' reset runs.
            m_LabelOverallProgress.Location = New System.Drawing.Point(LABEL_OVERALL_PROGRESS_POSITION_X, LABEL_OVERALL_PROGRESS_POSITION_Y)
            m_LabelOverallProgress.Size = New System.Drawing.Size(LABEL_OVERALL_PROGRESS_SIZE_X, LABEL_OVERALL_PROGRESS_SIZE_Y)
            Panel2.Controls.Add(m_LabelOverallProgress)

            '----------------------------------------------------------------------------
            '**[VDP PlgIn ERS-7]
            '   The connection setup should be executed using progress feedback to ensure a 
            '   high usability.
            '----------------------------------------------------------------------------
            m_Progressbar = New ProgressBar()
            m_Progressbar.Location = New Point(PROGRESSBAR_POSITION_X, PROGRESSBAR_POSITION_Y)
            m_Progressbar.Name = "ProgressBar1"
            m_Progressbar.Size = New System.Drawing.Size(PROGRESSBAR_SIZE_X, PROGRESSBAR_SIZY_Y)
            ' The maximum is 400, shared by all phases: 100 after the connection is set up, 200
            ' after the write, up to just under 300 while waiting, and 400 after the connection is
            ' closed.
            m_Progressbar.Maximum = BUTTON_EXCECUTE_POSITION_START_X
            m_Progressbar.Step = 1
            m_Progressbar.Value = 0
            m_Progressbar.TabIndex = 100
            m_Progressbar.Visible = False
            Panel2.Controls.Add(m_Progressbar)

        End Sub


        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            ' Headline, label and button texts come from the arguments as translation IDs.
            LabelHeadline.Text = Translator.GetEntry(m_ArgData.headLine.Value)
            m_LabelOverallProgress.Text = Translator.GetEntry(TRANSLATION_ID_OVERALL_PROGRESS)
            Label1RestFunctionName.Text = Translator.GetEntry(m_ArgData.functionLabel.Value)
            Button1PerformReset.Text = Translator.GetEntry(m_ArgData.functionButton.Value)
        End Sub

        ''' <summary>
        ''' Single path back to the idle state. It also re-enables the button, which is the only way
        ''' another reset can be started.
        ''' </summary>
        Private Sub SetStateToInitial()
            m_Progressbar.Value = 0
            m_Progressbar.Visible = False
            m_MyState = MyState.Initial
            Button1PerformReset.Enabled = True
            Return
        End Sub

        Private Sub PerformResetFunction()
            Dim arguments(3) As IKS.DTM.PrivateFunctions.IFunctionArgument

            ' Set Scope and Channel to default values 0 resp. 250
            m_ArgData.functionScope.IntValue = 0
            m_ArgData.functionChannel.IntValue = 250
            m_ArgData.functionCode.IntValue = m_ArgData.functionCodeValue.IntValue
            m_ArgData.functionStep.IntValue = 1
            arguments(0) = m_ArgData.functionScope
            arguments(1) = m_ArgData.functionChannel
            arguments(2) = m_ArgData.functionCode
            arguments(3) = m_ArgData.functionStep
            WriteToDevice(arguments)
            ' Set after the write is issued. CommTransactionsFinished_S only continues the
            ' sequence in this phase.
            m_MyState = MyState.PerformingResetFunction
            Return
        End Sub


        Private Sub FunctionDeviceControlCommunicationEstablished(ByVal status As Integer) Handles Me.DeviceControlCommunicationEstablished
            ' Status 0 or 1 counts as established, and 2 or 3 ends the run. Any other status in
            ' this phase matches no branch, so nothing changes. An event outside
            ' SetupCommunication ends the run.
            If (m_MyState = MyState.SetupCommunication And status <= 1) Then
                m_Progressbar.Value = 100
                PerformResetFunction()
                Return
            ElseIf (m_MyState = MyState.SetupCommunication And status = 2) Then
                ' Restore initial state.
                SetStateToInitial()
                Return
            ElseIf (m_MyState = MyState.SetupCommunication And status = 3) Then
                ' Restore initial state.
                SetStateToInitial()
                Return
            ElseIf (m_MyState <> MyState.SetupCommunication) Then
                ' Restore initial state.
                SetStateToInitial()
                Return
            End If
        End Sub


        Private Sub FunctionDeviceControlCommunicationAbortd(ByVal status As Integer) Handles Me.DeviceControlCommunicationAbortd

            ' Only a close that follows the reset sequence is evaluated by status. Status 0 fills
            ' the bar and returns to Initial through the timer, status 1 returns at once, and any
            ' other status changes nothing.
            If (m_MyState = MyState.AbortCommunication) Then
                If status = 0 Then
                    m_Progressbar.Value = BUTTON_EXCECUTE_POSITION_START_X

                    ' Timer1 keeps the default 100 ms interval, so the full bar stays visible for
                    ' about one tick before it is reset.
                    Timer1.Start()

                End If
                If status = 1 Then
                    SetStateToInitial()
                End If
            Else
                SetStateToInitial()
            End If


            Return
        End Sub

        Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
            ' Stopped first so each start produces a single tick.
            Timer1.Stop()
            SetStateToInitial()
        End Sub


        Private Sub ButtonFunctionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click

            ' Both checks require Initial, so clicks while a run is in progress do nothing.
            If m_MyState = MyState.Initial And ICommunication Is Nothing Then
                AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), _
                                            "", _
                                            MessageBoxButtons.OK, _
                                            MessageBoxIcon.Information, _
                                            MessageBoxDefaultButton.Button1)
            End If

            If m_MyState = MyState.Initial And Not ICommunication Is Nothing Then
                Button1PerformReset.Enabled = False

                ' Set state to SetupCommunication
                m_MyState = MyState.SetupCommunication

                ' Make the progressbar visible
                m_Progressbar.Visible = True

                ' The arguments go in with the values they currently hold. PerformResetFunction
                ' overwrites scope, channel, code and step only after the connection is
                ' established.
                CreateDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
                Return
            End If
            Return
        End Sub

        Private Sub UserControl_CommTransactionsFinished_S() Handles Me.CommTransactionsFinished_S
            Dim status As Integer

            status = m_ArgData.functionState.IntValue

            ' A functionState of 255 ends the run in any phase, before the phase is checked.
            If status = 255 Then
                SetStateToInitial()
                Return
            End If
            If (m_MyState = MyState.PerformingResetFunction) Then

                m_MyState = MyState.AbortCommunication
                m_Progressbar.Value = 200
                ' Do some waiting if necessary
                If m_ArgData.functionCodeValue.IntValue = 3 Then
                    ' Waiting happens only for function code 3. doWaiting gives the time in
                    ' milliseconds.
                    Dim doWaitMillis As Integer
                    doWaitMillis = m_ArgData.doWaiting.IntValue

                    ' The loop, and with it the division below, only runs when doWaiting is
                    ' greater than 0. It waits in 50 ms steps, so 120 ms becomes three steps, 150
                    ' ms.
                    While doWaitMillis > 0

                        ' Maps elapsed time onto roughly 200 to 299. Example with doWaiting 2000
                        ' and 1000 ms left: 200 + 50 * (2 - 1) - 1 = 249.
                        m_Progressbar.Value = 200 + (100 / (m_ArgData.doWaiting.IntValue / 1000)) * ((m_ArgData.doWaiting.IntValue / 1000) - (doWaitMillis / 1000)) - 1
                        System.Threading.Thread.Sleep(50)
                        doWaitMillis -= 50
                        ' Sleep blocks the UI thread. Without DoEvents the bar would not repaint
                        ' until the wait ends.
                        Application.DoEvents()
                    End While
                End If


                ' Closes the connection with the same argument objects. The result arrives in
                ' FunctionDeviceControlCommunicationAbortd.
                AbortDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
                Return
            End If

            Return
        End Sub
        Private Sub UserControl_CommTransactionsFinishedWithError_S(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError_S


            ' Any transaction error ends the run, whatever the phase.
            SetStateToInitial()

            Return
        End Sub
    End Class

End Namespace
