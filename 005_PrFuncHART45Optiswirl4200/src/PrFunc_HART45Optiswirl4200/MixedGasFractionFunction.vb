' Shows one percentage field for each function argument after the first, sums the fields and
' offers the Store button only when the total is within 0.1 of 100 and every field parsed and is
' free of a communication error. The constructor builds the fields. Load reads the readable
' arguments from the device. Store copies field values into the writable arguments and writes
' them. The CommTransactionsFinished handlers then refresh the fields and return to the idle
' state. m_MyState blocks a second transaction while one is running. Each field's position in
' m_ParameterControls matches its argument's index in FunctionArguments.
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports IKS.DTM.PrivateFunctions

Namespace PrFunc_HART45Optiswirl4200
<CLSCompliant(False)> Partial Public Class MixedGasFractionFunction
    Inherits CJaldetoAuxPrivateGUICommWizardQuickSetup
#Region "Members And Constants"
    ' define list of children
    Private m_Tooltip As ToolTip
    ''' <summary>
    ''' Tooltip text for the disabled Load button, refreshed on each SetLanguage call.
    ''' </summary>
    Private m_NoConnection As String
    ''' <summary>
    ''' Holds the CParameterControl fields. The VB Collection is 1-based, so Item(k) is the field
    ''' for FunctionArguments(k); argument 0 is only used as the heading in Label1.
    ''' </summary>
    Private m_ParameterControls As New Collection

    ' Variable declaration
    Private m_MyState As MyState = MyState.Initial
    Private m_ManufacturerInfo As CManufacturerInfo

    Private Const PARAMETER_CONTROLS_OFFSET_X As Integer = 8
    Private Const PARAMETER_CONTROLS_OFFSET_Y As Integer = 10
    Private Const PARAMETER_CONTROLS_SPLITTER1_POS As Integer = 31
    Private Const PARAMETER_CONTROLS_SPLITTER2_POS As Integer = 14
    Private Const PARAMETER_CONTROLS_SIZE_X As Integer = 550
    Private Const PARAMETER_CONTROLS_SIZE_Y As Integer = 24

    Private Const BUTTON_TEXT_MARGIN_TOP As Integer = 8
    Private Const BUTTON_TEXT_MARGIN_LEFT As Integer = 35

    Private Const m_INDEX_OFFSET As Integer = 1     ' due to real installation array-indexing with "-1"

    ''' <summary>
    ''' Tolerance for the sum check. A total of 99.95 passes (difference 0.05) while 99.9 or 100.1
    ''' does not.
    ''' </summary>
    Private Const m_EPSILON_TO_100_PERCENT As Double = 0.1

    ''' <summary>
    ''' Target total that all gas fractions together must reach.
    ''' </summary>
    Private Const m_TOTAL_PERCENT As Double = 100

#End Region

#Region "Constructor & Destructor"

    ''' <summary>
    ''' Builds the designer layout first, so the panels and labels that
    ''' InitializeAdditionalComponent styles and fills already exist.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'initialize the listview and the parameter control panel
        InitializeComponent()
        ' Needs the environment for the manufacturer info and the no-connection message.
        InitializeAdditionalComponent(a_env)
    End Sub

#End Region

#Region "Functions -------------------------------------------------------------"

    ''' <summary>
    ''' Sets colors and icons, loads translations, creates one fixed-range percent field per
    ''' argument from index 1 upward, and disables the whole control if no communication object
    ''' exists.
    ''' </summary>
    Private Sub InitializeAdditionalComponent(ByVal a_env As IAppEnvironment)
        Dim i As Integer

        m_ManufacturerInfo = New JALDETO.GUI.CManufacturerInfo(a_env)
        Me.Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        Me.Panel3.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA
        Me.Label6.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA
        Me.PictureBox1.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA

        '----------------------------------------------------------------------
        'Add 2 state icons for write and read
        Me.Label7.Text = ""
        ' Puts the summation picture behind the total box, which starts at "0.00" until the first
        ' recalculation.
        Load_Picture()
        Me.TextBox1.Text = "0.00"

        '----------------------------------------------------------------------
        ' Step 1: Init Language
        ButtonStore.Visible = False


        ' Dictionaries must be added before RunTranslation so their entries are available to
        ' GetEntry in SetLanguage.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")     'Item from the project "PrivateFunctions.vbproj"
        Me.Translator.AddDictionaryFile("DTMDataModel")             ' add language files
        ' run translation (based on settings in editor object)

        Me.Translator.RunTranslation(Me.AppEnvironment.Language)

        ' set current language
        ' this function is automatically called each time DTM-Framework switches
        ' language
        SetLanguage(Me.AppEnvironment.Language)

        ' ----------------------------------------------------------------------
        ' Step 2: Init Control content
        '

        Me.Label1.Text = Me.FunctionArguments(0).Name
        ' Runs again after the heading is set so every translated label is refreshed.
        SetLanguage(Me.AppEnvironment.Language)

        PictureBox2.BackgroundImageLayout = ImageLayout.Stretch
        PictureBox2.BackgroundImage = My.Resources.Resources.Read_Parameter.ToBitmap
        PictureBox6.BackgroundImageLayout = ImageLayout.Stretch
        PictureBox6.BackgroundImage = My.Resources.Resources.Write_Parameter.ToBitmap
        ' The write icon is only shown together with the Store button once the sum check passes.
        Me.PictureBox6.Visible = False

        ' ----------------------------------------------------------------------
        ' Step 3: Create control objects and add parameter controls to control

        m_Tooltip = New ToolTip

        ' Now, create CParameterControls for all Function Arguments
        For i = 1 To Me.FunctionArguments.Length - 1
            ' Each field shows the argument value with two decimals and is limited to the
            ' argument's own Range.
            Dim newControl As New CParameterControl(CParameterControl.e_ParamType.pt_FunctionArgumentWithFixedRange, Me.FunctionArguments(i), Me.AppEnvironment, "1", "%1.2lf")

            newControl.Caption = Me.FunctionArguments(i).Name

            ' Stacks fields 32 pixels apart (control height 24 plus 8). Argument 1 lands at y = 40
            ' and argument 2 at y = 72.
            newControl.Location = New Point(PARAMETER_CONTROLS_OFFSET_X, (i + 1 - 1) * (PARAMETER_CONTROLS_SIZE_Y + 8) + PARAMETER_CONTROLS_OFFSET_X)
            newControl.Name = "CParameterControl3"
            newControl.Size = New System.Drawing.Size(PARAMETER_CONTROLS_SIZE_X, PARAMETER_CONTROLS_SIZE_Y)
            newControl.Splitter1Pos = PARAMETER_CONTROLS_SPLITTER1_POS
            newControl.Splitter2Pos = PARAMETER_CONTROLS_SPLITTER2_POS
            newControl.StringLength = PARAMETER_CONTROLS_SPLITTER2_POS
            ' Tab order continues after the designer controls, starting at 18 for argument 1.
            newControl.TabIndex = 17 + i
            newControl.Unit = "%"
            newControl.Range = Me.FunctionArguments(i).Range

            ' Fields start at 0 in the Updating state until a device read replaces the value and
            ' sets them to OK.
            newControl.IntValue = 0
            newControl.DataState = CParameterControl.e_DataState.ds_Updating

            ' Every user edit recalculates the sum and the Store button visibility.
            AddHandler newControl.DataChangedByUser, AddressOf Me.ParameterControl_DataChangedByUserHandler

            ' add statuscontrol to control-list
            Me.Panel3.Controls.Add(newControl)

            ' add statuscontrol to collection
            m_ParameterControls.Add(newControl)
        Next

        'if ICommunication is not valid no connection to a device is established
        If ICommunication Is Nothing Then
            ' Without communication the control stays disabled and the user is told once, at
            ' construction.
            Me.Enabled = False
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) 'Msg No device is connected
        Else
            Me.Enabled = True
        End If
    End Sub

    ' set current language
    ' this function is automatically called each time DTM-Framework switches
    ' language
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        ' Base translation first; then the labels, button captions and tooltip text of this
        ' control are set again for the new language.
        MyBase.SetLanguage(a_strLanguage) ' language stuff done with the menuStates and contextMenuStates object
        Me.Label2.Text = Me.Translator.GetEntry("TXT_PARAMETER")
        Me.Label3.Text = Me.Translator.GetEntry("TXT_STATUS")
        Me.Label4.Text = Me.Translator.GetEntry("TXT_VALUE")
        Me.Label5.Text = Me.Translator.GetEntry("TXT_UNIT")
        Me.ButtonLoad.Text = Translator.GetEntry("BTN_LOAD").ToString
        Me.ButtonStore.Text = Translator.GetEntry("BTN_STORE").ToString
        Dim btnColor As Color
        ' The button background color is sampled from a pixel of the button image, so the write
        ' icon and the status label blend in with it.
        btnColor = My.Resources.Resources.ButtonBackground.GetPixel(10, 10)
        Me.PictureBox6.BackColor = btnColor
        Me.Label6.BackColor = btnColor
        ' Set NO Connection messages for Tooltip
        m_NoConnection = Me.Translator.GetEntry("MsgNoConnection")
    End Sub

#Region "Load bitmap pictures in graphic"

    ''' <summary>
    ''' Wraps the resource in a new Bitmap and shows it unscaled.
    ''' </summary>
    Private Sub Load_Picture()
        Dim newBitmap As Bitmap
        newBitmap = New Bitmap(My.Resources.Resources.Sum)
        Me.PictureBox1.BackgroundImageLayout = ImageLayout.None
        Me.PictureBox1.BackgroundImage = newBitmap

    End Sub

#End Region

    ''' <summary>
    ''' Totals all fields and decides whether Store may be offered. A field that does not parse
    ''' counts as 0 and marks a data error. Any field in communication error also blocks storing.
    ''' </summary>
    Private Sub calculateDeviceButtonVisibility()
        Dim visibilityState As Boolean = True
        Dim valueSum As Double

        For i As Integer = 1 To Me.FunctionArguments.Length - 1
            ' Item(i) of the 1-based collection is the field for FunctionArguments(i).
            Dim currentControl As CParameterControl = m_ParameterControls.Item(i + 1 - 1)
            Dim currenctValue As Double

            Try
                ' Parses with the current culture, which is why read values have their decimal
                ' separator replaced before display.
                currenctValue = Double.Parse(currentControl.Value)
            Catch e As Exception
                currenctValue = 0
                visibilityState = False
            End Try

            valueSum = valueSum + currenctValue
        Next
        ' Example: 40, 35 and 24.95 give "99.95", which is within tolerance.
        TextBox1.Text = valueSum.ToString("0.00")

        'Display the difference in comparison to the 100%
        For i As Integer = 1 To Me.FunctionArguments.Length - 1
            Dim currentControl As CParameterControl = m_ParameterControls.Item(i + 1 - 1)
            If currentControl.DataState = CParameterControl.e_DataState.ds_CommError Then
                visibilityState = False
            End If
        Next

        ' Both conditions are needed. A total of exactly 100 is still rejected if a field failed
        ' to parse or reported a communication error.
        If Abs(m_TOTAL_PERCENT - valueSum) < m_EPSILON_TO_100_PERCENT And visibilityState Then
            ButtonStore.Visible = True
            PictureBox6.Visible = True
            Label7.Visible = False
            ' Showing Store also resets the state to idle.
            m_MyState = MyState.Initial
        Else
            ButtonStore.Visible = False
            PictureBox6.Visible = False
            Label7.Visible = True

            ' Data Error Warning
            ' ------------------------------------------------------------
            If Not visibilityState Then Label7.Text = Me.Translator.GetEntry("TXT_DATA_ERROR")

            ' The difference is signed as 100 minus the sum: a total of 99.8 shows 0.200 and a
            ' total of 101 shows -1.000.
            If Abs(m_TOTAL_PERCENT - valueSum) >= m_EPSILON_TO_100_PERCENT Then Label7.Text = Me.Translator.GetEntry("TXT_DIFFERENCE") & ": " & Format(m_TOTAL_PERCENT - valueSum, "0.000") & "%  " & Me.Translator.GetEntry("TXT_WARNING")
        End If
    End Sub

    ''' <summary>
    ''' Plain absolute value used by the tolerance checks.
    ''' </summary>
    Private Function Abs(ByVal v As Double) As Double
        If v >= 0 Then
            Return v
        Else
            Return -v
        End If
    End Function

#Region "Read Data from device"

    ''' <summary>
    ''' Load button: reads every argument flagged readable, but only when no read or write is
    ''' already running.
    ''' </summary>
    Private Sub Button3(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLoad.Click

        ' Re-entry guard. A second click while a transaction is pending is ignored, so the finish
        ' handler sees one consistent state.
        If m_MyState <> MyState.ReadDataFromDevice And m_MyState <> MyState.WriteDataToDevice Then
            If Not (ICommunication Is Nothing) Then
                ' Starts as an empty array (length 0) and grows by one per readable argument.
                Dim args(-1) As IFunctionArgument

                Dim iCnt As Integer
                For iCnt = 1 To Me.FunctionArguments.Length - 1
                    If (Me.FunctionArguments(iCnt).ParameterFlags And TParameterFlags.NC_Read) = TParameterFlags.NC_Read Then
                        ' ReDim Preserve to the old length adds exactly one slot: length 0 becomes
                        ' 1, then 2, and so on.
                        ReDim Preserve args(args.Length)
                        args(args.Length - 1) = Me.FunctionArguments(iCnt)
                    End If
                Next

                ' If no argument is readable, nothing is sent and the state stays idle.
                If args.Length > 0 Then
                    m_MyState = MyState.ReadDataFromDevice
                    SetLanguage(Me.AppEnvironment.Language)
                    ' Closing stays locked until one of the CommTransactionsFinished handlers
                    ' calls OnUnlockClosing.
                    OnLockClosing()
                    ReadFromDevice(args)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Write Data to device"

    ''' <summary>
    ''' Store button: copies the field values into the writable arguments and writes them, guarded
    ''' like Load.
    ''' </summary>
    Private Sub Button5(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonStore.Click
        ' current state must be == no state
        'Protect call: only if no other comm-action is processed 
        If m_MyState <> MyState.WriteDataToDevice And m_MyState <> MyState.ReadDataFromDevice Then
            ' exists a communication?
            If Not (ICommunication Is Nothing) Then
                Dim iCnt As Integer
                'Step 1: Store parameter controls contents in the function arguments
                For iCnt = 1 To Me.FunctionArguments.Length - 1
                    Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt + 1 - 1)
                    If (Me.FunctionArguments(iCnt).ParameterFlags And TParameterFlags.NC_Write) = TParameterFlags.NC_Write Then
                        ' Must happen before collecting the arguments, otherwise the device would
                        ' receive the old argument values instead of the user's input.
                        Me.FunctionArguments(iCnt).Value = currentControl.Value
                    End If
                Next

                'Step 2: Collect all arguments with Write Flags set into an array
                Dim argsToBeWrittenToDevice(-1) As IFunctionArgument

                Dim iCnt2 As Integer
                For iCnt2 = 1 To Me.FunctionArguments.Length - 1
                    If (Me.FunctionArguments(iCnt2).ParameterFlags And TParameterFlags.NC_Write) = TParameterFlags.NC_Write Then
                        ReDim Preserve argsToBeWrittenToDevice(argsToBeWrittenToDevice.Length)
                        argsToBeWrittenToDevice(argsToBeWrittenToDevice.Length - 1) = Me.FunctionArguments(iCnt2)
                    End If
                Next

                ' any ParamterArguments found to be written to device?
                If argsToBeWrittenToDevice.Length > 0 Then
                    ' change state
                    m_MyState = MyState.WriteDataToDevice
                    SetLanguage(Me.AppEnvironment.Language)
                    OnLockClosing()
                    Me.WriteToDevice(argsToBeWrittenToDevice)
                End If
            End If
        End If
    End Sub

#End Region

#Region "Update Values to GUI and Status inclusive Display from Function Argument class"

    ''' <summary>
    ''' Called when a read or write completes. The branch is chosen by m_MyState, which the Load or
    ''' Store click set before the transaction started.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        Select Case m_MyState
            Case MyState.ReadDataFromDevice
                For iCnt As Integer = 1 To Me.FunctionArguments.Length - 1
                    Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt + 1 - 1)

                    If (Me.FunctionArguments(iCnt).ParameterFlags And TParameterFlags.NC_Read) = TParameterFlags.NC_Read Then
                        ' The device value may use either "," or "." as separator. Both are mapped
                        ' to the current culture's separator, so "12.5" shows as "12,5" under a
                        ' comma culture and parses again in calculateDeviceButtonVisibility.
                        currentControl.Value = Replace(Me.FunctionArguments(iCnt).Value, ",", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
                        currentControl.Value = Replace(currentControl.Value, ".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)

                        currentControl.DataState = CParameterControl.e_DataState.ds_OK
                    End If
                Next
                ' Recalculates after all fields are filled, so the Store decision uses the values
                ' just read.
                calculateDeviceButtonVisibility()
                OnUnlockClosing()
                m_MyState = MyState.Initial
            Case MyState.WriteDataToDevice
                For iCnt As Integer = 1 To Me.FunctionArguments.Length - 1
                    Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt + 1 - 1)
                    ' Only fields for written arguments are marked OK. The others keep their
                    ' current state.
                    If (Me.FunctionArguments(iCnt).ParameterFlags And TParameterFlags.NC_Write) = TParameterFlags.NC_Write Then
                        currentControl.DataState = CParameterControl.e_DataState.ds_OK
                    End If
                Next
                OnUnlockClosing()
                ' change state
                m_MyState = MyState.Initial
        End Select
    End Sub

    ''' <summary>
    ''' On a failed transaction, closing is unlocked first. Then every argument, including ones that
    ''' were not part of the transaction, is flagged UnFinished and its field shows a communication
    ''' error.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        OnUnlockClosing()

        Select Case m_MyState
            Case MyState.ReadDataFromDevice
                For iCnt As Integer = 1 To Me.FunctionArguments.Length - 1
                    Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt + 1 - 1)
                    Me.FunctionArguments(iCnt).ParameterFlags = Me.FunctionArguments(iCnt).ParameterFlags Or TParameterFlags.UnFinished
                    ' Reassigning FuncArg hands the field the argument with the UnFinished flag
                    ' now set.
                    currentControl.FuncArg = Me.FunctionArguments(iCnt)
                    currentControl.DataState = CParameterControl.e_DataState.ds_CommError
                Next
                ' The communication error states just set make the check hide the Store button and
                ' show the data error text.
                calculateDeviceButtonVisibility()
                m_MyState = MyState.Initial
            Case MyState.WriteDataToDevice
                For iCnt As Integer = 1 To Me.FunctionArguments.Length - 1
                    Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt + 1 - 1)
                    Me.FunctionArguments(iCnt).ParameterFlags = Me.FunctionArguments(iCnt).ParameterFlags Or TParameterFlags.UnFinished
                    currentControl.FuncArg = Me.FunctionArguments(iCnt)
                    currentControl.DataState = CParameterControl.e_DataState.ds_CommError
                Next
                ' After a failed write the Store button is left as it was. The fields show the
                ' errors, and a recalculation on the next edit will hide it.
                m_MyState = MyState.Initial
        End Select
    End Sub

    Private Sub ParameterControl_DataChangedByUserHandler(ByVal Sender As CParameterControl)
        calculateDeviceButtonVisibility()
    End Sub

#End Region

#Region "UpdateData to/from External Control"
    ''' <summary>
    ''' Runs after the framework pushes data to this control. It refreshes the heading and field
    ''' captions from the arguments, recalculates the sum, and enables Load and Store only when a
    ''' communication object exists.
    ''' </summary>
    Private Sub UserControlLoop_UpdateDataToExternalControlFinishedHandler() Handles Me.UpdateDataToExternalControlFinished

        Me.Label1.Text = Me.FunctionArguments(0).Name
        SetLanguage(Me.AppEnvironment.Language)

        For iCnt As Integer = 1 To Me.FunctionArguments.Length - 1
            Dim currentControl As CParameterControl = m_ParameterControls.Item(iCnt - 1 + 1)
            currentControl.Caption = Me.FunctionArguments(iCnt).Name
        Next
        calculateDeviceButtonVisibility()

        'Check if the device is connected and accordingly enable the Load and Store buttons
        If Not (ICommunication Is Nothing) Then
            ' Clears the no-connection tooltip set when the device was unavailable.
            m_Tooltip.RemoveAll()
            ButtonLoad.Enabled = True
            ButtonStore.Enabled = True
            ButtonLoad.Cursor = Cursors.Hand
            ButtonStore.Cursor = Cursors.Hand
        Else
            ' The tooltip is set on Load only, although both buttons are disabled.
            m_Tooltip.SetToolTip(ButtonLoad, m_NoConnection)
            ButtonLoad.Enabled = False
            ButtonStore.Enabled = False
            ButtonLoad.Cursor = Cursors.No
            ButtonStore.Cursor = Cursors.No

        End If

    End Sub

    ''' <summary>
    ''' A second handler for the same event. It enables or disables the whole control based on
    ''' AppEnvironment.Communication rather than ICommunication.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        'Making control enable/disable based on comm active/inactive 
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub
#End Region

#End Region

#Region "Internal Parameters Functions------------L"
    ''' <summary>
    ''' Initial means idle. The other two values mark which transaction the finish handlers must
    ''' complete.
    ''' </summary>
    Private Enum MyState As Integer
        Initial = 0
        ReadDataFromDevice = 1
        WriteDataToDevice = 2
    End Enum

#End Region

    ''' <summary>
    ''' Releases the tooltip created in InitializeAdditionalComponent and clears the reference so it
    ''' is not disposed twice.
    ''' </summary>
    Private Sub MixedGasFractionFunction_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
