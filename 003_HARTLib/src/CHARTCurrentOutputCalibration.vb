' Drives a stepwise current output calibration panel built on the current output simulation
' control. The base control reports step changes through StateChanged, which shows or hides the
' entry controls and enters simulation at step 2. It moves the output to the upper point at step 3
' and leaves simulation at step 4, or when returning to step 0 from steps 2 or 3. In steps 2 and 3
' the button handler checks the typed value against the range string in argument 3 or 4 and writes
' it through argument 1 or 2. Construction must end in MyInitialize2, because StateChanged ignores
' every step change until it has run.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.Reflection
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls

''' <summary>
''' Function arguments are used by position: 0 starts simulation, 1 and 2 take the measured values,
''' 3 and 4 hold the ranges, and 5 and 6, when present, give the translator key and the dictionary
''' file.
''' </summary>
Friend Class CHARTCurrentOutputCalibration
    Inherits CHARTCurrentOutputSimulation

    Private Const NAME_CURRENT_OUTPUT_CALIBRATION As String = "HARTLib.CurrentOutputCalibration"
    Private Const NAME_CURRENT_OUTPUT_SIMULATION_INVALID_VALUE As String = "HARTLib.MsgCurrentOutputSimulationInvalidValue"
    Private Const NAME_INVALID_VALUE As String = "HARTLib.CaptionInvalidValue"
    ''' <summary>
    ''' The step number is appended to this key to form the label key for each step, so step 3 gives
    ''' HARTLib.CurrentOutputCalibration_Step3.
    ''' </summary>
    Private Const NAME_CURRENT_OUTPUT_CALIBRATION_STEP As String = "HARTLib.CurrentOutputCalibration_Step"
    Private Const NAME_CONNECTION_NOT_ESTABLISHED As String = "HARTLib.MsgConnectionNotEstablished"
    Private Const NAME_NO_CONNECTION As String = "HARTLib.CaptionNoConnection"

    ''' <summary>
    ''' These placeholders in the invalid value message are replaced by the lower and upper bound of
    ''' the current range.
    ''' </summary>
    Private Const PLACEHOLDER_LLCV As String = "$LLCV"
    Private Const PLACEHOLDER_ULCV As String = "$ULCV"

    ''' <summary>
    ''' Step seen by the last fully handled StateChanged call; step 0 uses it to know whether
    ''' simulation was entered.
    ''' </summary>
    Private m_PreviousState As Integer = 0
    ''' <summary>
    ''' Stays False until MyInitialize2 runs; while False, StateChanged does nothing, so step
    ''' changes raised during construction are ignored.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False

    ''' <summary>
    ''' Builds the controls only; the flag stays False here, so StateChanged never acts on an
    ''' instance made this way.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' InitializeComponent must come before MyInitialize2, which sets label keys and the language
    ''' on the created controls.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        InitializeComponent()
        MyInitialize2()
    End Sub

    Protected Overrides Sub CJaldetoButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim m_minVal As Double
        Dim m_maxVal As Double
        Dim l_valueTextBox As String = Me.TextBox1.Text

        ' Both '.' and ',' become the current culture's decimal separator, so either is accepted;
        ' in a culture using ',' the entry 3.98 becomes 3,98 and parses as 3.98.
        l_valueTextBox = l_valueTextBox.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        l_valueTextBox = l_valueTextBox.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

        ' Bounds come from argument 3 in step 2 and argument 4 in step 3; in any other step both
        ' stay 0, so only 0 passes the check.
        If Me.State = 2 Then
            GetMinMaxValue(Me.FunctionArguments(3).Value, m_minVal, m_maxVal)
        ElseIf Me.State = 3 Then
            GetMinMaxValue(Me.FunctionArguments(4).Value, m_minVal, m_maxVal)
        End If

        ' IsNumeric and Double.Parse both use the current culture, matching the normalized text.
        ' With range 3.8..4.2, the entry 4.05 is written, while 4.5 shows the message with $LLCV
        ' and $ULCV replaced by 3.8 and 4.2.
        If IsNumeric(l_valueTextBox) Then
            If Double.Parse(l_valueTextBox) >= m_minVal And Double.Parse(l_valueTextBox) <= m_maxVal Then
                SetMeasuredCurrentValue(l_valueTextBox)
            Else
                AppEnvironment.ShowMessage(Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_SIMULATION_INVALID_VALUE).Replace(PLACEHOLDER_LLCV, m_minVal.ToString).Replace(PLACEHOLDER_ULCV, m_maxVal.ToString), Me.Translator.GetEntry(NAME_INVALID_VALUE), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
            End If
        Else
            ' Text that is not numeric gets the same message as a value outside the range.
            AppEnvironment.ShowMessage(Me.Translator.GetEntry(NAME_CURRENT_OUTPUT_SIMULATION_INVALID_VALUE).Replace(PLACEHOLDER_LLCV, m_minVal.ToString).Replace(PLACEHOLDER_ULCV, m_maxVal.ToString), Me.Translator.GetEntry(NAME_INVALID_VALUE), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' Updates the step label, the visibility of the entry controls and the device simulation for
    ''' the new step.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        If Not m_ComponentsInitialized Then Exit Sub

        Me.CJaldetoLabel1.TranslatorKey = NAME_CURRENT_OUTPUT_CALIBRATION_STEP & NewState.ToString
        Me.CJaldetoLabel1.SetLanguage(Me.Translator)

        Select Case NewState
            Case 0
                ' Simulation is left only if the previous step had entered it; returning from step
                ' 1 or 4 sends nothing.
                If m_PreviousState = 2 Or m_PreviousState = 3 Then
                    LeaveSimulationMode()
                End If
                Me.CJaldetoLabel2.Visible = False
                Me.TextBox1.Visible = False
                Me.Label2.Visible = False
                Me.CJaldetoButton1.Visible = False
            Case 1
                Me.CJaldetoLabel2.Visible = False
                Me.TextBox1.Visible = False
                Me.Label2.Visible = False
                Me.CJaldetoButton1.Visible = False
            Case 2
                ' Without a communication object the step is refused and the panel goes back to
                ' step 1; this early exit leaves m_PreviousState unchanged.
                If Me.ICommunication Is Nothing Then
                    AppEnvironment.ShowMessage(Me.Translator.GetEntry(NAME_CONNECTION_NOT_ESTABLISHED), Me.Translator.GetEntry(NAME_NO_CONNECTION), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1)
                    State = 1
                    Exit Sub
                End If

                ' Back stays disabled while simulation runs and is re-enabled only if entering
                ' fails; 4 is the default entry for the first point.
                Me.CJaldetoProgressBar1.BackButton.Enabled = False
                Me.TextBox1.Text = "4"
                If Not EnterSimulationMode() Then
                    Me.CJaldetoProgressBar1.BackButton.Enabled = True
                    State = 1
                    Exit Sub
                End If
                Me.CJaldetoLabel2.Visible = True
                Me.TextBox1.Visible = True
                Me.Label2.Visible = True
                Me.CJaldetoButton1.Visible = True
            Case 3
                ' Moves the simulated output to 20 and pre-fills the entry; the entry controls
                ' stay visible from step 2.
                SetCurrentValue("20")
                Me.TextBox1.Text = "20"
            Case 4
                ' Ends simulation and hides the entry; Back stays disabled.
                LeaveSimulationMode()
                Me.CJaldetoProgressBar1.BackButton.Enabled = False
                Me.CJaldetoLabel2.Visible = False
                Me.TextBox1.Visible = False
                Me.Label2.Visible = False
                Me.CJaldetoButton1.Visible = False
        End Select

        ' Recorded only after a step has been fully handled.
        m_PreviousState = NewState
    End Sub

    ''' <summary>
    ''' Writes "4" through argument 0 to start simulation at the 4 mA point. Any exception is shown
    ''' and gives False; StateChanged then goes back to state 1.
    ''' </summary>
    Protected Overloads Overrides Function EnterSimulationMode() As Boolean
        Try
            Me.FunctionArguments(0).Value = "4"
            WriteToDevice(Me.FunctionArguments(0))

            Return True
        Catch ex As Exception
            Dim className As String
            Dim exMessage As String
            'SET_EXCEPTION
            className = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            exMessage = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            Me.AppEnvironment.ShowMessage(exMessage, className, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the flag first, so later step changes are handled, then picks the translator source.
    ''' With exactly five arguments the built-in key is used. Otherwise argument 6 is loaded as a
    ''' dictionary file before argument 5 is taken as the key, so that key can be found. With six
    ''' arguments, reading index 6 throws, and the exception reaches whoever called the constructor.
    ''' </summary>
    Private Sub MyInitialize2()
        m_ComponentsInitialized = True

        SetEnabledState()

        If Me.FunctionArguments.Length = 5 Then
            TranslatorKey = NAME_CURRENT_OUTPUT_CALIBRATION
        Else
            Me.Translator.AddDictionaryFile(Me.FunctionArguments(6).Value)
            TranslatorKey = Me.FunctionArguments(5).Value
        End If

        ' Starts the step label at step 0 and then applies the environment language to all
        ' controls.
        Me.CJaldetoLabel1.TranslatorKey = NAME_CURRENT_OUTPUT_CALIBRATION_STEP & "0"
        Me.SetLanguage(Me.AppEnvironment.Language)
    End Sub

    ''' <summary>
    ''' Disables the whole panel when the environment has no communication object; it runs again
    ''' after each external data update. Step 2 checks the ICommunication property instead.
    ''' </summary>
    Private Sub SetEnabledState()
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub

    'SET_EXCEPTION
    Protected Overridable Function SetMeasuredCurrentValue(a_Value As String) As Boolean
        ' Writes through argument 1 in step 2 or argument 2 in step 3; in any other step nothing
        ' is written and True is still returned. An exception from the write is shown and gives
        ' False.
        Try

            If Me.State = 2 Then
                Me.FunctionArguments(1).Value = a_Value
                WriteToDevice(Me.FunctionArguments(1))
            ElseIf Me.State = 3 Then
                Me.FunctionArguments(2).Value = a_Value
                WriteToDevice(Me.FunctionArguments(2))
            End If

            Return True
        Catch ex As Exception
            Dim className As String
            Dim exMessage As String
            'SET_EXCEPTION
            className = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            exMessage = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            Me.AppEnvironment.ShowMessage(exMessage, className, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits a range text such as 3.8..4.2 into its bounds. The '..' becomes ';' before the dots
    ''' are normalized, since otherwise the separator would turn into decimal separators. A text
    ''' already written as 3.8;4.2 splits the same way.
    ''' </summary>
    Protected Overridable Sub GetMinMaxValue(ByVal a_Range As String, ByRef a_MinVal As Double, ByRef a_MaxVal As Double)
        Try

            Dim l_TextMinVal As String
            Dim l_TextMaxVal As String
            Dim l_Range As String
            l_Range = a_Range.Replace("..", ";")
            l_TextMinVal = l_Range.Split(";"c)(0)
            ' Without a separator there is no second element and an exception is raised here,
            ' before either output is assigned, so both keep the caller's values.
            l_TextMaxVal = l_Range.Split(";"c)(1)
            l_TextMinVal = l_TextMinVal.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            l_TextMinVal = l_TextMinVal.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            l_TextMaxVal = l_TextMaxVal.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            l_TextMaxVal = l_TextMaxVal.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            a_MinVal = Double.Parse(l_TextMinVal)
            ' If only the upper bound fails to parse, the lower bound has already been set.
            a_MaxVal = Double.Parse(l_TextMaxVal)
        Catch ex As Exception
            Dim className As String
            Dim exMessage As String
            'SET_EXCEPTION
            className = "Exception occured in " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name
            'SET_EXCEPTION
            exMessage = "Exception occured in " & vbCrLf & "Assembly: " & System.Reflection.Assembly.GetExecutingAssembly.ToString & vbCrLf & "Function: " & System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "Exception Source: " & ex.Source & vbCrLf & "Exception Message: " & ex.Message
            ' Failures are shown but not rethrown, so the caller goes on with whatever bounds were
            ' set.
            Me.AppEnvironment.ShowMessage(exMessage, className, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Sub

    ''' <summary>
    ''' Re-evaluates the enabled state after the base control finishes updating data, so the panel
    ''' follows the current communication object.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        SetEnabledState()
    End Sub
End Class
