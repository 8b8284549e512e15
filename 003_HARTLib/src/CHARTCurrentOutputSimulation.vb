Imports System.Globalization
Imports JALDETO.GUI.Controls
Imports JALDETO.GUI
Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Step panel driven by State: 0 is the welcome step, 1 shows only step text, 2 enters simulation
''' and shows the value input, and 3 leaves simulation. The device is in simulation only while the
''' panel is on step 2.
''' </summary>
Friend Class CHARTCurrentOutputSimulation

    ''' <summary>
    ''' NAME for current output simulation
    ''' </summary>
    Private Const NAME_CURRENT_OUTPUT_SIMULATION As String = "HARTLib.CurrentOutputSimulation"
    Private Const NAME_CURRENT_OUTPUT_SIMULATION_STEP As String = "HARTLib.CurrentOutputSimulation_Step"
    Private Const NAME_CONNECTION_NOT_ESTABLISHED As String = "HARTLib.MsgConnectionNotEstablished"
    Private Const NAME_NO_CONNECTION As String = "HARTLib.CaptionNoConnection"
    Private Const NAME_CAPTION_METHOD_RUNNING As String = "HARTLib.CaptionMethodRunning"
    Private Const NAME_MESSAGE_METHOD_RUNNING As String = "HARTLib.MsgMethodRunning"

    Private Const NAME_CURRENT_VALUE As String = "HARTLib.CurrentValue"
    Private Const NAME_BUTTON_SET_CURRENT_VALUE As String = "HARTLib.ButtonSetCurrentValue"
    Private Const NAME_MESSAGE_DEVICE_IN_WRITE_PROTECT_MODE As String = "HARTLib.MsgDeviceInWriteProtMode"
    Private Const NAME_CAPTION_DEVICE_IN_WRITE_PROTECT_MODE As String = "HARTLib.CaptionDeviceInWriteProtMode"
    Private Const NAME_MESSAGE_DEVICE_IN_MD_MODE As String = "HARTLib.MsgDeviceInMdMode"
    Private Const NAME_CAPTION_DEVICE_IN_MD_MODE As String = "HARTLib.CaptionDeviceInMdMode"
    Private Const NAME_MESSAGE_ACCESS_RESTRICTED As String = "HARTLib.MsgAccessRestricted"
    Private Const NAME_CAPTION_ACCESS_RESTRICTED As String = "HARTLib.CaptionAccessRestricted"
    Private Const NAME_MESSAGE_UNKNOWN_COMM_ERROR As String = "HARTLib.MsgUnknownCommError"
    Private Const NAME_CAPTION_UNKNOWN_COMM_ERROR As String = "HARTLib.CaptionUnknownCommError"
    Private Const NAME_INVALID_SIMULATION_VALUE As String = "HARTLib.MsgCurrentOutputSimulationInvalidValue"
    Private Const NAME_CAPTION_INVALID_VALUE As String = "HARTLib.CaptionInvalidValue"

    ''' <summary>
    ''' This token in a step text is replaced with both limits, so lower 4 and upper 20 give "4-20".
    ''' </summary>
    Private Const PLACEHOLDER_CURRENT_MIN_MAX As String = "{CurMin}-{CurMax}"

    ''' <summary>
    ''' These tokens appear in the unknown communication error text and the invalid value text, and
    ''' are filled in before display.
    ''' </summary>
    Private Const PLACEHOLDER_ITEM As String = "$ITEM"
    Private Const PLACE_HOLDER_RESPONSE_CODE As String = "$RESP_CODE"
    Private Const PLACE_HOLDER_RESPONSE_CODE_TEXT As String = "$RESP_CODE_TEXT"
    Private Const PLACEHOLDER_LLCV As String = "$LLCV"
    Private Const PLACEHOLDER_ULCV As String = "$ULCV"

    Private m_LowerLimitCurrentValue As Double
    Private m_UpperLimitCurrentValue As Double
    Private m_ComponentsInitialized As Boolean = False
    ''' <summary>
    ''' This holds the last handled step, so step 0 can tell whether simulation was entered.
    ''' </summary>
    Private m_PreviousState As Integer = 0

    ''' <summary>
    ''' Protected standard constructor
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Standard constructor
    ''' </summary>
    ''' <param name="a_args">The function arguments passed by the user at method startup.</param>
    ''' <param name="a_env">The application environment.</param>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        InitializeComponent()
        ' MyInitialize must run after InitializeComponent because it sets keys on the controls
        ' created there.
        MyInitialize()
    End Sub

    ''' <summary>
    ''' Handles the various steps of the Current Output simulation
    ''' </summary>
    ''' <param name="Sender">The button that is pressed</param>
    ''' <param name="NewState">The numerical identifier of the method's next step</param>
    Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        ' Calls that arrive before MyInitialize has run are ignored, so the labels and limits are
        ' not used while they are unset.
        If m_ComponentsInitialized = False Then Exit Sub

        ' The step text key is the base key plus the step number, such as
        ' "HARTLib.CurrentOutputSimulation_Step2".
        CJaldetoLabel1.TranslatorKey = NAME_CURRENT_OUTPUT_SIMULATION_STEP & NewState.ToString
        CJaldetoLabel1.SetLanguage(Translator)

        If CJaldetoLabel1.Text.IndexOf(PLACEHOLDER_CURRENT_MIN_MAX) >= 0 Then
            ' The limits are formatted with the current culture, so 3.8 shows as "3,8" where the
            ' comma is the decimal separator.
            CJaldetoLabel1.Text = CJaldetoLabel1.Text.Replace(PLACEHOLDER_CURRENT_MIN_MAX, m_LowerLimitCurrentValue.ToString & "-" & m_UpperLimitCurrentValue.ToString)
        End If

        Select Case NewState
            Case 0
                ' The leave write is sent only when returning straight from step 2. Step 3 has
                ' already left simulation, and step 1 never entered it.
                If m_PreviousState = 2 Then LeaveSimulationMode()
                CJaldetoLabel2.Visible = False 'CurrentValue
                TextBox1.Visible = False 'CurrentValue
                Label2.Visible = False 'mA
                CJaldetoButton1.Visible = False 'Set Curr. Value
            Case 1
                CJaldetoLabel2.Visible = False 'CurrentValue
                TextBox1.Visible = False 'CurrentValue
                Label2.Visible = False
                CJaldetoButton1.Visible = False
            Case 2
                ' Without a connection, the panel is forced back to step 1. Returning here skips
                ' the m_PreviousState update, so a later step 0 sends no leave write.
                If ICommunication Is Nothing Then
                    AppEnvironment.ShowMessage(Translator.GetEntry(NAME_CONNECTION_NOT_ESTABLISHED), _
                        Translator.GetEntry(NAME_NO_CONNECTION), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
                    State = 1
                    Return
                Else
                    ' Going back is blocked while simulating, so step 2 is left only forward
                    ' through step 3, which ends simulation.
                    CJaldetoProgressBar1.BackButton.Enabled = False
                    ' The text box starts at the lower limit, which is the same value
                    ' EnterSimulationMode writes.
                    TextBox1.Text = m_LowerLimitCurrentValue.ToString
                    If Not EnterSimulationMode() Then
                        CJaldetoProgressBar1.BackButton.Enabled = True
                        State = 1
                        Return
                    End If
                End If

                CJaldetoLabel2.Visible = True 'CurrentValue
                TextBox1.Visible = True 'CurrentValue
                Label2.Visible = True
                CJaldetoButton1.Visible = True
            Case 3
                LeaveSimulationMode()
                ' Going back is blocked here as well, because returning to step 2 would enter
                ' simulation again.
                CJaldetoProgressBar1.BackButton.Enabled = False
                CJaldetoLabel2.Visible = False 'CurrentValue
                TextBox1.Visible = False 'CurrentValue
                Label2.Visible = False
                CJaldetoButton1.Visible = False
        End Select
        m_PreviousState = NewState
    End Sub

    ''' <summary>
    ''' Called when the user clicks the Close button in the GUI.
    ''' </summary>
    ''' <returns>False if the method is running and cannot be closed.</returns>
    ''' <remarks>
    ''' The method can only be closed when it is not running, if the method is executing any steps,
    ''' the user's action is denied.
    ''' </remarks>
    Public Overrides Function Close() As Boolean
        ' Closing is refused on every step except 0. The device may still be simulating, or the
        ' method may be mid-way.
        If Not State = 0 Then
            Dim capt As String = Translator.GetEntry(NAME_CAPTION_METHOD_RUNNING)
            Dim msg As String = Translator.GetEntry(NAME_MESSAGE_METHOD_RUNNING)
            AppEnvironment.ShowMessage(msg, capt, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Return False
        End If
        Return MyBase.Close()
    End Function

    ''' <summary>
    ''' Initialization of the method.
    ''' </summary>
    Protected Overridable Sub MyInitialize()
        ' The flag is set first so that the State = 0 at the end of this method reaches
        ' StateChanged.
        m_ComponentsInitialized = True

        ' Argument 1 is the lower limit and argument 2 is the upper limit. Argument 0 carries
        ' every value written to the device.
        m_LowerLimitCurrentValue = CDbl(FunctionArguments(1).DoubleValue)
        m_UpperLimitCurrentValue = CDbl(FunctionArguments(2).DoubleValue)

        ' The dictionary must be loaded before any GetEntry or SetLanguage call, or the keys would
        ' not resolve.
        Translator.AddDictionaryFile("HARTLibDictionary")

        TranslatorKey = NAME_CURRENT_OUTPUT_SIMULATION
        CJaldetoLabel1.TranslatorKey = NAME_CURRENT_OUTPUT_SIMULATION_STEP & "0"
        CJaldetoLabel2.TranslatorKey = NAME_CURRENT_VALUE
        CJaldetoButton1.TranslatorKey = NAME_BUTTON_SET_CURRENT_VALUE

        Translator.RegisterCtrl(CJaldetoLabel1)
        Translator.RegisterCtrl(CJaldetoLabel2)
        Translator.RegisterCtrl(CJaldetoButton1)

        SetLanguage(AppEnvironment.Language)

        ' First step is the Welcome step.
        State = 0
    End Sub

#Region " IEC Routines "

    ''' <summary>
    ''' Enters the current output simulation mode of operation.
    ''' </summary>
    ''' <returns>True if successful, False if an error occured.</returns>
    ''' <remarks>
    ''' IEC Transactions performed:
    ''' <list>
    ''' <item>Access Restricted</item>
    ''' <item>Device Variable Simulation</item>
    ''' <item>Write Protect Mode</item>
    ''' <item>Multi-drop Mode</item>
    ''' <item>Unknown Comm. Error</item>
    ''' </list>
    ''' </remarks>
    Protected Overridable Function EnterSimulationMode() As Boolean
        Try
            ' Entering simulation writes the lower limit as the first simulated value.
            FunctionArguments(0).Value = m_LowerLimitCurrentValue.ToString
            WriteToDevice(FunctionArguments(0))
            Return True
        Catch ex As Exception
            ' The caption and message name the failing method at runtime, so the three routines
            ' below can share the same text.
            Dim capt As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            Dim msg As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            AppEnvironment.ShowMessage(msg, capt, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Leaves the current output simulation mode of operation.
    ''' </summary>
    ''' <returns>True if successful, False if an error occured.</returns>
    ''' <remarks>
    ''' IEC Transactions performed:
    ''' <list>
    ''' <item>Access Restricted</item>
    ''' <item>Device Variable Simulation</item>
    ''' <item>Write Protect Mode</item>
    ''' <item>Multi-drop Mode</item>
    ''' <item>Unknown Comm. Error</item>
    ''' </list>
    ''' </remarks>
    Protected Overridable Function LeaveSimulationMode() As Boolean
        Try
            ' Leaving simulation writes "0" through the same argument that carries the simulated
            ' values.
            FunctionArguments(0).Value = "0"
            WriteToDevice(FunctionArguments(0))
            Return True
        Catch ex As Exception
            Dim capt As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            Dim msg As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            AppEnvironment.ShowMessage(msg, capt, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the current value of the device to the give value.
    ''' </summary>
    ''' <param name="a_Value">The value to which the device's current is set.</param>
    ''' <returns>True if successful, False if an error occured.</returns>
    ''' <remarks>
    ''' IEC Transactions performed:
    ''' <list>
    ''' <item>Access Restricted</item>
    ''' <item>Device Variable Simulation</item>
    ''' <item>Write Protect Mode</item>
    ''' <item>Multi-drop Mode</item>
    ''' <item>Unknown Comm. Error</item>
    ''' </list>
    ''' </remarks>
    Protected Overridable Function SetCurrentValue(ByVal a_Value As String) As Boolean
        Try
            FunctionArguments(0).Value = a_Value
            WriteToDevice(FunctionArguments(0))
            Return True
        Catch ex As Exception
            Dim capt As String = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name
            Dim msg As String = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod.ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            AppEnvironment.ShowMessage(msg, capt, MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Handles any communitication errors.
    ''' </summary>
    ''' <param name="a_args">The details of the failed communication item.</param>
    ''' <remarks>This method is automatically called any time an error occurs in the communication 
    ''' (as registered in the IEC procedures, this exclude the communication errors starting with E_).</remarks>
    Protected Overridable Sub CHARTCurrentOutputSimulation_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

        ' Only the first response code byte is checked. Codes 7, 11 and 16 get their own texts,
        ' and any other code gets the generic text with the item and code filled in.
        Select Case a_args.ResponseCode(0)
            Case 7 ' Write-protection mode
                AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_DEVICE_IN_WRITE_PROTECT_MODE), _
                    Translator.GetEntry(NAME_CAPTION_DEVICE_IN_WRITE_PROTECT_MODE), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Case 11 ' Multi-drop mode
                AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_DEVICE_IN_MD_MODE), _
                    Translator.GetEntry(NAME_CAPTION_DEVICE_IN_MD_MODE), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Case 16 ' access restricted
                AppEnvironment.ShowMessage(Translator.GetEntry(NAME_MESSAGE_ACCESS_RESTRICTED), _
                    Translator.GetEntry(NAME_CAPTION_ACCESS_RESTRICTED), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            Case Else ' unknown error 
                Dim response As String = Translator.GetEntry(NAME_MESSAGE_UNKNOWN_COMM_ERROR)
                response = response.Replace(PLACEHOLDER_ITEM, a_args.Item)
                response = response.Replace(PLACE_HOLDER_RESPONSE_CODE_TEXT, a_args.ResponseCodeText)
                response = response.Replace(PLACE_HOLDER_RESPONSE_CODE, a_args.ResponseCode(0).ToString)

                AppEnvironment.ShowMessage(response, _
                    Translator.GetEntry(NAME_CAPTION_UNKNOWN_COMM_ERROR), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
        End Select

        ' Any communication error resets the panel to step 0. If the last recorded step was 2,
        ' this also sends the leave write.
        State = 0
        Call Me.StateChanged(Nothing, State)
    End Sub

    ''' <summary>
    ''' Button handler which sets the Current Value to the passed value.
    ''' </summary>
    ''' <param name="sender">The button pressed</param>
    ''' <param name="e">The event data.</param>
    Protected Overridable Sub CJaldetoButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CJaldetoButton1.Click
        Dim value As String = TextBox1.Text
        ' The message is built up front because both rejection branches show it.
        Dim message As String = Translator.GetEntry(NAME_INVALID_SIMULATION_VALUE)
        message = message.Replace(PLACEHOLDER_LLCV, m_LowerLimitCurrentValue.ToString)
        message = message.Replace(PLACEHOLDER_ULCV, m_UpperLimitCurrentValue.ToString)
        ' Both "." and "," become the culture's decimal separator. For example, "12.5" turns into
        ' "12,5" under a comma culture, and a grouping separator is read as a decimal point.
        value = value.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        value = value.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        If IsNumeric(value) Then
            ' Both limits are inclusive. The normalized string is sent to the device, not the
            ' parsed Double.
            If (Double.Parse(value) >= m_LowerLimitCurrentValue) And (Double.Parse(value) <= m_UpperLimitCurrentValue) Then
                SetCurrentValue(value)
            Else
                AppEnvironment.ShowMessage(message, Translator.GetEntry(NAME_CAPTION_INVALID_VALUE), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
            End If
        Else
            AppEnvironment.ShowMessage(message, Translator.GetEntry(NAME_CAPTION_INVALID_VALUE), MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' A key pressed in the text box raises this event
    ''' </summary>
    ''' <param name="sender">The text box.</param>
    ''' <param name="e">The user's key press</param>
    Protected Overridable Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Pressing Enter (character 13) runs the same validation and write as the button.
        If Asc(e.KeyChar) = 13 Then
            CJaldetoButton1_Click(Me, New EventArgs)
        End If
    End Sub

End Class
