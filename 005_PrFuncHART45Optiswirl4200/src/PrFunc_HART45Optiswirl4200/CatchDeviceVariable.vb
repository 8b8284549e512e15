' A Windows Forms user control that lets the user view and edit one set of device parameters: a
' capture mode, a device type, a device ID, a capture command, a slot number and a time value. The
' values are held in positional function arguments, and the inherited ReadFromDevice and
' WriteToDevice calls read and write them. The constructor maps the arguments, builds the
' translated labels and combo boxes, and starts a read when a communication interface exists. The
' m_MyState field gates the two picture-box buttons, which act only in the Initial state. The
' transaction-finished handlers copy read results into the controls and then return the state to
' Initial, and the capture-command combo box decides which slot-number list is offered.
Imports System.Windows.Forms
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports HartLib

Namespace PrFunc_HART45Optiswirl4200
''' <summary>
''' The argument list, Translator, AppEnvironment, ICommunication and the
''' ReadFromDevice/WriteToDevice calls come from CJaldetoAuxPrivateGUIComm, and the device reads and
''' writes in this control go through those inherited members.
''' </summary>
<System.CLSCompliant(False)> _
Public Class CatchDeviceVariable
    Inherits CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' Parameterless constructor: it only builds the designer controls. It does no translation,
    ''' fills no combo box and starts no read, so the control stays without content.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        m_NeedSpecialDispose = False
    End Sub

    ''' <summary>
    ''' The steps run in this order: designer controls, dictionaries, argument mapping, translated
    ''' texts, then either the not-connected path or the initial read.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()
        ' Both dictionaries are added before SetLanguage runs, because every GetEntry call in
        ' SetLanguage and its helpers resolves keys against them.
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' This must come before SetLanguage. SetLanguage reads the label keys from m_Arguments,
        ' and CheckCommunication uses m_Tooltip, and both are assigned here, so swapping the calls
        ' would fail with a null reference.
        InitializeParameter(a_env)
        SetLanguage(Me.AppEnvironment.Language)
        ' Without communication the control is disabled and stays in NotConnected. The
        ' UpdateDataToExternalControlFinished handler at the end of the class starts the read
        ' later, once AppEnvironment.Communication is available.
        If Me.ICommunication Is Nothing Then
            m_MyState = MyState.NotConnected
            Me.Enabled = False
            a_env.ShowMessage(Me.Translator.GetEntry("msg_DeviceIsNotConnected"), "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        Else
            Me.Enabled = True
            m_MyState = MyState.InitialReadingParameters
            ' The read results are applied in UserControl_CommTransactionsFinished, which copies
            ' them into the controls because the state is InitialReadingParameters.
            ReadInitialValues(a_args)

        End If
        m_NeedSpecialDispose = True

    End Sub


    ''' <summary>
    ''' Holds references to the argument objects themselves. Setting IntValue or Value through this
    ''' field changes the same objects that the read and write arrays hand to the base class.
    ''' </summary>
    Private m_Arguments As ArgData

    ''' <summary>
    ''' Positions 0 to 12 of the argument list. Position 0 and positions 7 to 12 carry translation
    ''' keys for the labels, and positions 1 to 6 carry the device values.
    ''' </summary>
    Private Structure ArgData
        Public m_LabelHeadline As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_CaptureMode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_ExpDeviceType As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_SlaveDeviceID As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_SlotNumber As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_SheedTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_CaptureCommand As IKS.DTM.PrivateFunctions.IFunctionArgument

        Public m_LabelCaptureMode As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelDeviceType As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelDeviceID As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelSlotNumber As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LKabelShedTime As IKS.DTM.PrivateFunctions.IFunctionArgument
        Public m_LabelCaptureCommand As IKS.DTM.PrivateFunctions.IFunctionArgument
    End Structure

    ''' <summary>
    ''' Capture-mode items are added in the order 0, 1, 2, so each value equals its list position.
    ''' The code relies on this by using SelectedIndex and the stored value interchangeably.
    ''' </summary>
    Private Const TXT_CAPTURE_MODE_OFF As String = "TXT_CATCH_DEVICE_VARIABLE_OFF"
    Private Const TXT_CAPTURE_MODE_ACK As String = "TXT_CATCH_DEVICE_VARIABLE_ACK"
    Private Const TXT_CAPTURE_MODE_BACK As String = "TXT_CATCH_DEVICE_VARIABLE_BACK"
    Private Const VALUE_CAPTURE_MODE_OFF As Integer = 0
    Private Const VALUE_CAPTURE_MODE_ACK As Integer = 1
    Private Const VALUE_CAPTURE_MODE_BACK As Integer = 2
    Private Const TXT_LABEL_HEX As String = "TXT_CATCH_DEVICE_VARIABLE_HEX"
    Private Const TXT_CAPTURE_MODE_COMMAND_1 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_1"
    Private Const TXT_CAPTURE_MODE_COMMAND_2 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_2"
    Private Const TXT_CAPTURE_MODE_COMMAND_3 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_3"
    Private Const TXT_CAPTURE_MODE_COMMAND_9 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9"
    Private Const TXT_CAPTURE_MODE_COMMAND_33 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_33"
    ''' <summary>
    ''' Command values 1, 2, 3, 9 and 33 sit at list positions 0 to 4. The finish handler and the
    ''' store click translate between value and position with matching Select Case blocks.
    ''' </summary>
    Private Const VALUE_CAPTURE_MODE_COMMAND_1 As Integer = 1
    Private Const VALUE_CAPTURE_MODE_COMMAND_2 As Integer = 2
    Private Const VALUE_CAPTURE_MODE_COMMAND_3 As Integer = 3
    Private Const VALUE_CAPTURE_MODE_COMMAND_9 As Integer = 9
    Private Const VALUE_CAPTURE_MODE_COMMAND_33 As Integer = 33

    ''' <summary>
    ''' For every command the slot values run 1 to n in list order, so a slot value is always its
    ''' position plus one. The read handler and the store click depend on that.
    ''' </summary>
    Private Const TEXT_SLOT_NUMBER_COMMAND_1_PV As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_1_PV"
    Private Const VALUE_SLOT_NUMBER_COMMAND_1_PV As Integer = 1

    Private Const TEXT_SLOT_NUMBER_COMMAND_2_LOOP_MA As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_2_LOOPMA"
    Private Const TEXT_SLOT_NUMBER_COMMAND_2_PCT_RANGE As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_2_PCT_RANGE"
    Private Const VALUE_SLOT_NUMBER_COMMAND_2_LOOP_MA As Integer = 1
    Private Const VALUE_SLOT_NUMBER_COMMAND_2_PCT_RANGE As Integer = 2

    Private Const TEXT_SLOT_NUMBER_COMMAND_3_PV As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_3_PV"
    Private Const TEXT_SLOT_NUMBER_COMMAND_3_SV As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_3_SV"
    Private Const TEXT_SLOT_NUMBER_COMMAND_3_TV As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_3_TV"
    Private Const TEXT_SLOT_NUMBER_COMMAND_3_QV As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_3_QV"
    Private Const VALUE_SLOT_NUMBER_COMMAND_3_PV As Integer = 1
    Private Const VALUE_SLOT_NUMBER_COMMAND_3_SV As Integer = 2
    Private Const VALUE_SLOT_NUMBER_COMMAND_3_TV As Integer = 3
    Private Const VALUE_SLOT_NUMBER_COMMAND_3_QV As Integer = 4

    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT0 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_0"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT1 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_1"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT2 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_2"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT3 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_3"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT4 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_4"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT5 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_5"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT6 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_6"
    Private Const TEXT_SLOT_MUMBER_COMMAND_9_SLOT7 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_9_SLOT_7"
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT0 As Integer = 1
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT1 As Integer = 2
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT2 As Integer = 3
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT3 As Integer = 4
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT4 As Integer = 5
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT5 As Integer = 6
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT6 As Integer = 7
    Private Const VALUE_SLOT_MUMBER_COMMAND_9_SLOT7 As Integer = 8

    Private Const TEXT_SLOT_MUMBER_COMMAND_33_Slot0 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_33_Slot0"
    Private Const TEXT_SLOT_MUMBER_COMMAND_33_Slot1 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_33_Slot1"
    Private Const TEXT_SLOT_MUMBER_COMMAND_33_Slot2 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_33_Slot2"
    Private Const TEXT_SLOT_MUMBER_COMMAND_33_Slot3 As String = "TXT_CATCH_DEVICE_VARIABLE_COMMAND_33_Slot3"
    Private Const VALUE_SLOT_MUMBER_COMMAND_33_Slot0 As Integer = 1
    Private Const VALUE_SLOT_MUMBER_COMMAND_33_Slot1 As Integer = 2
    Private Const VALUE_SLOT_MUMBER_COMMAND_33_Slot2 As Integer = 3
    Private Const VALUE_SLOT_MUMBER_COMMAND_33_Slot3 As Integer = 4

    ''' <summary>
    ''' Transitions: NotConnected or Initial go to a reading or writing state when a read or write
    ''' starts. Finishing, or finishing with an error, returns to Initial.
    ''' </summary>
    Private Enum MyState
        NotConnected          '0
        InitialReadingParameters '1
        Initial '2
        ReReadingParameters '3
        WritingParameters  '4
    End Enum

    ''' <summary>
    ''' Only the Initial state lets the load and store clicks start a transaction, so a second click
    ''' during a running transaction is ignored.
    ''' </summary>
    Private m_MyState As MyState

    ''' <summary>
    ''' Expects the function argument list to hold at least 13 entries in the order given by
    ''' ArgData.
    ''' </summary>
    Private Sub InitializeParameter(ByVal a_env As IAppEnvironment)

        m_ManufacturerInfo = New CManufacturerInfo(a_env)

        Panel2.BackColor = m_ManufacturerInfo.IdentificationAreaBackColor
        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        ' The picture boxes are transparent so that the button images assigned later show without
        ' a box colour behind them.
        PictureBox1.BackColor = System.Drawing.Color.Transparent
        PictureBox2.BackColor = System.Drawing.Color.Transparent

        PictureBox1.BackgroundImageLayout = ImageLayout.None
        PictureBox2.BackgroundImageLayout = ImageLayout.None


        m_Arguments.m_LabelHeadline = Me.FunctionArguments(0)
        m_Arguments.m_CaptureMode = Me.FunctionArguments(1)
        m_Arguments.m_ExpDeviceType = Me.FunctionArguments(2)
        m_Arguments.m_SlaveDeviceID = Me.FunctionArguments(3)
        m_Arguments.m_SlotNumber = Me.FunctionArguments(4)
        m_Arguments.m_SheedTime = Me.FunctionArguments(5)
        m_Arguments.m_CaptureCommand = Me.FunctionArguments(6)

        m_Arguments.m_LabelCaptureMode = Me.FunctionArguments(7)
        m_Arguments.m_LabelDeviceType = Me.FunctionArguments(8)
        m_Arguments.m_LabelDeviceID = Me.FunctionArguments(9)
        m_Arguments.m_LabelSlotNumber = Me.FunctionArguments(10)
        m_Arguments.m_LKabelShedTime = Me.FunctionArguments(11)
        m_Arguments.m_LabelCaptureCommand = Me.FunctionArguments(12)

        ' Created here because CheckCommunication and the Disposed handler both use it, and
        ' CheckCommunication already runs during the first SetLanguage.
        m_Tooltip = New System.Windows.Forms.ToolTip()

    End Sub

    ''' <summary>
    ''' Returning to Initial is what makes the load and store buttons respond again.
    ''' </summary>
    Public Sub setStateInitial()
        m_MyState = MyState.Initial
    End Sub

    ''' <summary>
    ''' Rebuilds the slot list for the command currently selected in ComboBoxCaptureCommand. That
    ''' box must have a selection, because SelectedItem is cast and read without a check. A command
    ''' value outside 1, 2, 3, 9 and 33 leaves the slot list as it was.
    ''' </summary>
    Public Sub SetLanguageSlotNumber(ByVal a_strLanguage As String)
        ' Each branch clears the list, adds new items with translated texts and selects the first
        ' one. Example: command 1 gives a single item with value 1.
        If DirectCast(ComboBoxCaptureCommand.SelectedItem, ComboBoxItem).value = VALUE_CAPTURE_MODE_COMMAND_1 Then

            ComboBoxSlotNumber.Items.Clear()

            Dim newItem1 As New ComboBoxItem

            newItem1.arg = VALUE_SLOT_NUMBER_COMMAND_1_PV
            newItem1.value = VALUE_SLOT_NUMBER_COMMAND_1_PV
            newItem1.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_1_PV)

            ComboBoxSlotNumber.Items.Add(newItem1)

            ComboBoxSlotNumber.SelectedIndex = 0

        End If

        ' Command 2 offers two slots, values 1 and 2.
        If DirectCast(ComboBoxCaptureCommand.SelectedItem, ComboBoxItem).value = VALUE_CAPTURE_MODE_COMMAND_2 Then

            ComboBoxSlotNumber.Items.Clear()

            Dim newItem1 As New ComboBoxItem

            newItem1.arg = VALUE_SLOT_NUMBER_COMMAND_2_LOOP_MA
            newItem1.value = VALUE_SLOT_NUMBER_COMMAND_2_LOOP_MA
            newItem1.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_2_LOOP_MA)

            Dim newItem2 As New ComboBoxItem

            newItem2.arg = VALUE_SLOT_NUMBER_COMMAND_2_PCT_RANGE
            newItem2.value = VALUE_SLOT_NUMBER_COMMAND_2_PCT_RANGE
            newItem2.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_2_PCT_RANGE)

            ComboBoxSlotNumber.Items.Add(newItem1)
            ComboBoxSlotNumber.Items.Add(newItem2)

            ComboBoxSlotNumber.SelectedIndex = 0

        End If

        ' Command 3 offers four slots, values 1 to 4.
        If DirectCast(ComboBoxCaptureCommand.SelectedItem, ComboBoxItem).value = VALUE_CAPTURE_MODE_COMMAND_3 Then

            ComboBoxSlotNumber.Items.Clear()

            Dim newItem1 As New ComboBoxItem

            newItem1.arg = VALUE_SLOT_NUMBER_COMMAND_3_PV
            newItem1.value = VALUE_SLOT_NUMBER_COMMAND_3_PV
            newItem1.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_3_PV)

            Dim newItem2 As New ComboBoxItem

            newItem2.arg = VALUE_SLOT_NUMBER_COMMAND_3_SV
            newItem2.value = VALUE_SLOT_NUMBER_COMMAND_3_SV
            newItem2.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_3_SV)

            Dim newItem3 As New ComboBoxItem

            newItem3.arg = VALUE_SLOT_NUMBER_COMMAND_3_TV
            newItem3.value = VALUE_SLOT_NUMBER_COMMAND_3_TV
            newItem3.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_3_TV)

            Dim newItem4 As New ComboBoxItem

            newItem4.arg = VALUE_SLOT_NUMBER_COMMAND_3_QV
            newItem4.value = VALUE_SLOT_NUMBER_COMMAND_3_QV
            newItem4.text = Me.Translator.GetEntry(TEXT_SLOT_NUMBER_COMMAND_3_QV)

            ComboBoxSlotNumber.Items.Add(newItem1)
            ComboBoxSlotNumber.Items.Add(newItem2)
            ComboBoxSlotNumber.Items.Add(newItem3)
            ComboBoxSlotNumber.Items.Add(newItem4)

            ComboBoxSlotNumber.SelectedIndex = 0

        End If

        ' Command 9 offers eight slots, values 1 to 8. This is the largest list, so a stored slot
        ' number above 8 is always clamped when it is shown.
        If DirectCast(ComboBoxCaptureCommand.SelectedItem, ComboBoxItem).value = VALUE_CAPTURE_MODE_COMMAND_9 Then

            ComboBoxSlotNumber.Items.Clear()

            Dim newItem1 As New ComboBoxItem

            newItem1.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT0
            newItem1.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT0
            newItem1.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT0)

            Dim newItem2 As New ComboBoxItem

            newItem2.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT1
            newItem2.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT1
            newItem2.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT1)

            Dim newItem3 As New ComboBoxItem

            newItem3.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT2
            newItem3.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT2
            newItem3.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT2)

            Dim newItem4 As New ComboBoxItem

            newItem4.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT3
            newItem4.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT3
            newItem4.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT3)

            Dim newItem5 As New ComboBoxItem

            newItem5.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT4
            newItem5.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT4
            newItem5.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT4)

            Dim newItem6 As New ComboBoxItem

            newItem6.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT5
            newItem6.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT5
            newItem6.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT5)

            Dim newItem7 As New ComboBoxItem

            newItem7.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT6
            newItem7.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT6
            newItem7.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT6)

            Dim newItem8 As New ComboBoxItem

            newItem8.arg = VALUE_SLOT_MUMBER_COMMAND_9_SLOT7
            newItem8.value = VALUE_SLOT_MUMBER_COMMAND_9_SLOT7
            newItem8.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_9_SLOT7)

            ComboBoxSlotNumber.Items.Add(newItem1)
            ComboBoxSlotNumber.Items.Add(newItem2)
            ComboBoxSlotNumber.Items.Add(newItem3)
            ComboBoxSlotNumber.Items.Add(newItem4)
            ComboBoxSlotNumber.Items.Add(newItem5)
            ComboBoxSlotNumber.Items.Add(newItem6)
            ComboBoxSlotNumber.Items.Add(newItem7)
            ComboBoxSlotNumber.Items.Add(newItem8)

            ComboBoxSlotNumber.SelectedIndex = 0

        End If

        ' Command 33 offers four slots, values 1 to 4.
        If DirectCast(ComboBoxCaptureCommand.SelectedItem, ComboBoxItem).value = VALUE_CAPTURE_MODE_COMMAND_33 Then

            ComboBoxSlotNumber.Items.Clear()

            Dim newItem1 As New ComboBoxItem

            newItem1.arg = VALUE_SLOT_MUMBER_COMMAND_33_Slot0
            newItem1.value = VALUE_SLOT_MUMBER_COMMAND_33_Slot0
            newItem1.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_33_Slot0)

            Dim newItem2 As New ComboBoxItem

            newItem2.arg = VALUE_SLOT_MUMBER_COMMAND_33_Slot1
            newItem2.value = VALUE_SLOT_MUMBER_COMMAND_33_Slot1
            newItem2.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_33_Slot1)

            Dim newItem3 As New ComboBoxItem

            newItem3.arg = VALUE_SLOT_MUMBER_COMMAND_33_Slot2
            newItem3.value = VALUE_SLOT_MUMBER_COMMAND_33_Slot2
            newItem3.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_33_Slot2)

            Dim newItem4 As New ComboBoxItem

            newItem4.arg = VALUE_SLOT_MUMBER_COMMAND_33_Slot3
            newItem4.value = VALUE_SLOT_MUMBER_COMMAND_33_Slot3
            newItem4.text = Me.Translator.GetEntry(TEXT_SLOT_MUMBER_COMMAND_33_Slot3)

            ComboBoxSlotNumber.Items.Add(newItem1)
            ComboBoxSlotNumber.Items.Add(newItem2)
            ComboBoxSlotNumber.Items.Add(newItem3)
            ComboBoxSlotNumber.Items.Add(newItem4)

            ComboBoxSlotNumber.SelectedIndex = 0

        End If
    End Sub

    ''' <summary>
    ''' True only while SetLanguageCaptureCommand refills the command list. The two callers of
    ''' SetLanguageSlotNumber check it before rebuilding.
    ''' </summary>
    Private CommandNumberUpdateInProgress As Boolean = False

    Public Sub SetLanguageCaptureCommand(ByVal a_strLanguage As String)
        ' called on type init and if the language is changed by the user
        ' will set ComboBoxCaptureCommand and ComboBoxSlotNumber to invalid

        ' set a flag while updated to avoid recursive method call of SetLanguageSlotNumber by the OnChange Event
        CommandNumberUpdateInProgress = True

        ' The items are created anew on each call, so a language change replaces every item text.
        ComboBoxCaptureCommand.Items.Clear()

        Dim newItem1 As New ComboBoxItem

        newItem1.arg = VALUE_CAPTURE_MODE_COMMAND_1
        newItem1.value = VALUE_CAPTURE_MODE_COMMAND_1
        newItem1.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_COMMAND_1)

        Dim newItem2 As New ComboBoxItem

        newItem2.arg = VALUE_CAPTURE_MODE_COMMAND_2
        newItem2.value = VALUE_CAPTURE_MODE_COMMAND_2
        newItem2.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_COMMAND_2)

        Dim newItem3 As New ComboBoxItem

        newItem3.arg = VALUE_CAPTURE_MODE_COMMAND_3
        newItem3.value = VALUE_CAPTURE_MODE_COMMAND_3
        newItem3.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_COMMAND_3)

        Dim newItem4 As New ComboBoxItem

        newItem4.arg = VALUE_CAPTURE_MODE_COMMAND_9
        newItem4.value = VALUE_CAPTURE_MODE_COMMAND_9
        newItem4.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_COMMAND_9)

        Dim newItem5 As New ComboBoxItem

        newItem5.arg = VALUE_CAPTURE_MODE_COMMAND_33
        newItem5.value = VALUE_CAPTURE_MODE_COMMAND_33
        newItem5.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_COMMAND_33)

        ComboBoxCaptureCommand.Items.Add(newItem1)
        ComboBoxCaptureCommand.Items.Add(newItem2)
        ComboBoxCaptureCommand.Items.Add(newItem3)
        ComboBoxCaptureCommand.Items.Add(newItem4)
        ComboBoxCaptureCommand.Items.Add(newItem5)

        ' Selects position 3, the item with value 9, as the default until a read result overrides
        ' it. Because the flag is still set, the change handler skips the slot rebuild, and
        ' SetLanguage calls SetLanguageSlotNumber right after this method.
        ComboBoxCaptureCommand.SelectedIndex = 3

        CommandNumberUpdateInProgress = False
    End Sub

    ''' <summary>
    ''' Fills the capture-mode list with the translated Off, Ack and Back entries in value order.
    ''' </summary>
    Public Sub SetLanguageComboboxCaptureMode(ByVal a_strLanguage As String)


        ComboBoxCaptureMode.Items.Clear()

        Dim newItem1 As New ComboBoxItem

        newItem1.arg = VALUE_CAPTURE_MODE_OFF
        newItem1.value = VALUE_CAPTURE_MODE_OFF
        newItem1.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_OFF)

        Dim newItem2 As New ComboBoxItem

        newItem2.arg = VALUE_CAPTURE_MODE_ACK
        newItem2.value = VALUE_CAPTURE_MODE_ACK
        newItem2.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_ACK)

        Dim newItem3 As New ComboBoxItem

        newItem3.arg = VALUE_CAPTURE_MODE_BACK
        newItem3.value = VALUE_CAPTURE_MODE_BACK
        newItem3.text = Me.Translator.GetEntry(TXT_CAPTURE_MODE_BACK)

        ComboBoxCaptureMode.Items.Add(newItem1)
        ComboBoxCaptureMode.Items.Add(newItem2)
        ComboBoxCaptureMode.Items.Add(newItem3)

        ' The constant is used as an index because value and position match. Every language change
        ' therefore resets the mode to Off, and the change handler hides the dependent fields.
        ComboBoxCaptureMode.SelectedIndex = VALUE_CAPTURE_MODE_OFF

    End Sub

    ''' <summary>
    ''' The button caption is drawn 25 pixels from the left and 8 pixels from the top of the
    ''' background image.
    ''' </summary>
    Private Const BUTTON_TEXT_MARGIN_TOP As Integer = 8
    Private Const BUTTON_TEXT_MARGIN_LEFT As Integer = 25
    Private m_LoadImage_Image As Image
    Private m_LoadImage_Graphics As Graphics
    Private m_LoadImage_StrFormat As StringFormat
    Private m_LoadImage_Font As Font
    ''' <summary>
    ''' True from a load click until the Timer1 tick, and decides whether the framed or the plain
    ''' image is shown.
    ''' </summary>
    Private m_LoadButtonPressed As Boolean

    ''' <summary>
    ''' Builds the load button image. It disposes the previous Graphics, Font and StringFormat,
    ''' draws the translated BTN_LOAD text onto the button background, and then picks the framed or
    ''' the plain version according to m_LoadButtonPressed.
    ''' </summary>
    Public Sub setLanguageReadButton(ByVal a_strLanguage As String)

        If m_LoadImage_Graphics IsNot Nothing Then m_LoadImage_Graphics.Dispose()
        If m_LoadImage_Font IsNot Nothing Then m_LoadImage_Font.Dispose()
        If m_LoadImage_StrFormat IsNot Nothing Then m_LoadImage_StrFormat.Dispose()
        m_LoadImage_Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point)

        ' create transparent background image
        m_LoadImage_Image = My.Resources.ButtonBackground

        ' create graphics object
        m_LoadImage_Graphics = Graphics.FromImage(m_LoadImage_Image)

        ' create string format with sentence alignment
        m_LoadImage_StrFormat = New StringFormat()
        m_LoadImage_StrFormat.Alignment = StringAlignment.Near

        ' draw text to graphics object / image
        Using textBrush As New SolidBrush(System.Drawing.Color.Black)
            ' The layout rectangle has the size of the picture box and is shifted by the margins,
            ' so a long caption wraps or is cut inside that area.
            m_LoadImage_Graphics.DrawString(Me.Translator.GetEntry("BTN_LOAD"), m_LoadImage_Font, textBrush, New Rectangle(BUTTON_TEXT_MARGIN_LEFT, BUTTON_TEXT_MARGIN_TOP, PictureBox1.Width, PictureBox1.Height), m_LoadImage_StrFormat)
        End Using

        ' assign new image to picturebox
        If m_LoadButtonPressed Then
            ' draw frame on button when pressed once
            PictureBox1.BackgroundImage = SimpleHelpFunctions.drawButtonFrame(m_LoadImage_Image)
        Else
            ' assign new image to picturebox
            PictureBox1.BackgroundImage = m_LoadImage_Image
        End If
    End Sub

    ''' <summary>
    ''' Index 0, the Off entry, hides every device field. Any other index, including -1 when nothing
    ''' is selected, shows them all.
    ''' </summary>
    Public Sub calculateVisibility(ByVal captureModeSelectedIndex As Integer)
        Dim newVisibility As Boolean
        If captureModeSelectedIndex = 0 Then
            newVisibility = False
        Else
            newVisibility = True
        End If

        If newVisibility Then

            LabelDeviceType.Visible = True
            TextBoxIntegerDeviceType.Visible = True
            LabelH1.Visible = True
            TextBoxHexDeviceType.Visible = True
            LabelDeviceID.Visible = True
            TextBoxIntegerDeviceID.Visible = True
            LabelH2.Visible = True
            TextBoxHexDeviceID.Visible = True

            LabelCaptureCommand.Visible = True
            ComboBoxCaptureCommand.Visible = True
            LabelSlotNumber.Visible = True
            ComboBoxSlotNumber.Visible = True

            LabelShedTime.Visible = True
            TextBoxDoubleShedTime.Visible = True
            LabelSeconds.Visible = True


        Else

            LabelDeviceType.Visible = False
            TextBoxIntegerDeviceType.Visible = False
            LabelH1.Visible = False
            TextBoxHexDeviceType.Visible = False
            LabelDeviceID.Visible = False
            TextBoxIntegerDeviceID.Visible = False
            LabelH2.Visible = False
            TextBoxHexDeviceID.Visible = False

            LabelCaptureCommand.Visible = False
            ComboBoxCaptureCommand.Visible = False
            LabelSlotNumber.Visible = False
            ComboBoxSlotNumber.Visible = False

            LabelShedTime.Visible = False
            TextBoxDoubleShedTime.Visible = False
            LabelSeconds.Visible = False

        End If
    End Sub


    ''' <summary>
    ''' Store-button counterparts of the load image fields; setLanguageWriteButton replaces them on
    ''' each call.
    ''' </summary>
    Private m_StoreImage_Image As Image
    Private m_StoreImage_Graphics As Graphics
    Private m_StoreImage_StrFormat As StringFormat
    Private m_StoreImage_Font As Font
    Private m_StoreButtonPressed As Boolean

    Private m_ManufacturerInfo As JALDETO.GUI.CManufacturerInfo

    ''' <summary>
    ''' Same procedure as setLanguageReadButton, but with the BTN_STORE text, PictureBox2 and
    ''' m_StoreButtonPressed.
    ''' </summary>
    Public Sub setLanguageWriteButton(ByVal a_strLanguage As String)

        If m_StoreImage_Graphics IsNot Nothing Then m_StoreImage_Graphics.Dispose()
        If m_StoreImage_Font IsNot Nothing Then m_StoreImage_Font.Dispose()
        If m_StoreImage_StrFormat IsNot Nothing Then m_StoreImage_StrFormat.Dispose()
        m_StoreImage_Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point)

        ' create transparent background image
        m_StoreImage_Image = My.Resources.ButtonBackground

        ' create graphics object
        m_StoreImage_Graphics = Graphics.FromImage(m_StoreImage_Image)

        ' create string format with sentence alignment
        m_StoreImage_StrFormat = New StringFormat()
        m_StoreImage_StrFormat.Alignment = StringAlignment.Near

        ' draw text to graphics object / image
        Using textBrush As New SolidBrush(System.Drawing.Color.Black)
            m_StoreImage_Graphics.DrawString(Me.Translator.GetEntry("BTN_STORE"), m_StoreImage_Font, textBrush, New Rectangle(BUTTON_TEXT_MARGIN_LEFT, BUTTON_TEXT_MARGIN_TOP, PictureBox2.Width, PictureBox2.Height), m_StoreImage_StrFormat)
        End Using


        ' assign new image to picturebox
        If m_StoreButtonPressed Then
            ' draw frame on button when pressed once
            PictureBox2.BackgroundImage = SimpleHelpFunctions.drawButtonFrame(m_StoreImage_Image)
        Else
            ' assign new image to picturebox
            PictureBox2.BackgroundImage = m_StoreImage_Image
        End If
    End Sub

    Private m_Tooltip As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Translated in SetLanguage before CheckCommunication reads it; it is Nothing until the first
    ''' SetLanguage.
    ''' </summary>
    Private m_NoConnection As String

    ''' <summary>
    ''' Changes only the cursor and the tooltip of both buttons. Whether a click starts a
    ''' transaction is decided by m_MyState, not here.
    ''' </summary>
    Public Sub CheckCommunication()

        If Me.ICommunication IsNot Nothing Then
            ' initialize tooltip component  load button
            PictureBox1.Cursor = Cursors.Hand
            PictureBox2.Cursor = Cursors.Hand

            ' Removing all tooltips clears the no-connection hint once a communication interface
            ' exists.
            m_Tooltip.RemoveAll()

        Else
            PictureBox1.Cursor = Cursors.No
            PictureBox2.Cursor = Cursors.No

            m_Tooltip.SetToolTip(PictureBox1, m_NoConnection)
            m_Tooltip.SetToolTip(PictureBox2, m_NoConnection)
        End If

    End Sub

    ''' <summary>
    ''' The order matters. The labels come first, then the capture mode, then the command, then the
    ''' slot list, because the slot list depends on the command selection. The no-connection text is
    ''' translated before CheckCommunication uses it.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        ' The Value of each label argument is used as a dictionary key, not as display text.
        LabelHeadline.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelHeadline.Value)
        LabelCaptureMode.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelCaptureMode.Value)
        LabelDeviceType.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelDeviceType.Value)
        LabelDeviceID.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelDeviceID.Value)
        LabelSlotNumber.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelSlotNumber.Value)
        LabelShedTime.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LKabelShedTime.Value)
        LabelCaptureCommand.Text = Me.Translator.GetEntry(Me.m_Arguments.m_LabelCaptureCommand.Value)



        LabelH1.Text = Me.Translator.GetEntry(TXT_LABEL_HEX)
        LabelH2.Text = Me.Translator.GetEntry(TXT_LABEL_HEX)

        SetLanguageComboboxCaptureMode(a_strLanguage)
        SetLanguageCaptureCommand(a_strLanguage)
        ' This explicit rebuild is needed because SetLanguageCaptureCommand suppressed the one its
        ' own selection change would trigger.
        SetLanguageSlotNumber(a_strLanguage)

        setLanguageReadButton(a_strLanguage)
        setLanguageWriteButton(a_strLanguage)


        m_NoConnection = Me.Translator.GetEntry("MsgNoConnection")
        CheckCommunication()

        If m_StoreButtonPressed Then
            ' draw frame on button when pressed once
            PictureBox2.BackgroundImage = SimpleHelpFunctions.drawButtonFrame(m_StoreImage_Image)
        Else
            ' assign new image to picturebox
            PictureBox2.BackgroundImage = m_StoreImage_Image
        End If



    End Sub

    ''' <summary>
    ''' Takes positions 1 to 6 of the given array, in the same order as the load and store arrays:
    ''' mode, device type, device ID, slot, time, command. It is called with the constructor
    ''' arguments and later with FunctionArguments.
    ''' </summary>
    Private Sub ReadInitialValues(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument)

        m_MyState = MyState.InitialReadingParameters

        Dim ReadInitialArgs(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
        ReadInitialArgs(0) = a_args(1)
        ReadInitialArgs(1) = a_args(2)
        ReadInitialArgs(2) = a_args(3)
        ReadInitialArgs(3) = a_args(4)
        ReadInitialArgs(4) = a_args(5)
        ReadInitialArgs(5) = a_args(6)

        ReadFromDevice(ReadInitialArgs)
    End Sub

    ''' <summary>
    ''' After a read, copies the argument values into the controls. After a write, it only raises
    ''' the update event. In every handled state it ends in Initial.
    ''' </summary>
    Private Sub UserControl_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If ((m_MyState = MyState.InitialReadingParameters) Or (m_MyState = MyState.ReReadingParameters)) Then
            RaiseUpdateDataEvent()


            ' The mode value is used directly as an index, which works because values 0 to 2 match
            ' the positions.
            ComboBoxCaptureMode.SelectedIndex = m_Arguments.m_CaptureMode.IntValue

            ' Example: IntValue 33 selects position 4. A value outside the five cases leaves the
            ' current selection unchanged. A change of selection raises the handler, which
            ' rebuilds the slot list.
            Select Case m_Arguments.m_CaptureCommand.IntValue
                Case 1 : ComboBoxCaptureCommand.SelectedIndex = 0
                Case 2 : ComboBoxCaptureCommand.SelectedIndex = 1
                Case 3 : ComboBoxCaptureCommand.SelectedIndex = 2
                Case 9 : ComboBoxCaptureCommand.SelectedIndex = 3
                Case VALUE_CAPTURE_MODE_COMMAND_33 : ComboBoxCaptureCommand.SelectedIndex = 4
            End Select

            ' Only call SetLanguageSlotNumber if it is not triggered by ComboBoxCaptureCommand_SelectedIndexChanged
            If (CommandNumberUpdateInProgress = False) Then
                ' Assigning the same SelectedIndex again raises no change event. This call makes
                ' sure the slot list matches the command even when the command selection did not
                ' move.
                SetLanguageSlotNumber(Me.AppEnvironment.Language)
            End If

            Dim SlotNumberIndex As Integer
            SlotNumberIndex = m_Arguments.m_SlotNumber.IntValue
            ' Clamps the stored slot to the list length. Example: command 2 has two items, so a
            ' stored 5 becomes 2 and selects position 1. A stored 0 gives index -1, which leaves
            ' nothing selected.
            If SlotNumberIndex > ComboBoxSlotNumber.Items.Count Then
                SlotNumberIndex = ComboBoxSlotNumber.Items.Count
            End If
            ComboBoxSlotNumber.SelectedIndex = SlotNumberIndex - 1

            ' Setting the decimal boxes fires their TextChanged handlers, which bring the hex
            ' boxes in line.
            TextBoxIntegerDeviceType.setIntegerValue(m_Arguments.m_ExpDeviceType.IntValue)
            TextBoxIntegerDeviceID.setIntegerValue(m_Arguments.m_SlaveDeviceID.IntValue)

            'still issue with dot and comma. in German the database has the value 1,0 while the exam system has problems to deal with it.
            'it thinks dot and comma should not be interchanged,  another problem is, that in this case the exam system sets a zero instead of another comma: 1,0 to 10
            'same problem for the other screens with double values...
            Dim tmp_SheedTime As Double = 0

            ' TryParse uses the current culture, like the ToString call in the store click, and it
            ' yields 0 when the text cannot be parsed.
            Double.TryParse(m_Arguments.m_SheedTime.Value, tmp_SheedTime)

            TextBoxDoubleShedTime.setDoubleValue(tmp_SheedTime)


            setStateInitial()
        ElseIf (m_MyState = MyState.WritingParameters) Then
            ' After a write the controls keep the values the user entered; only the update event
            ' is raised.
            RaiseUpdateDataEvent()

            'we can not resets everything on the page, as the values need to stay visible until the user changes something.
            'And we are not sure, if this could lead to an user interference which the customer doesn not want to allow.

            setStateInitial()
        End If
    End Sub

    ''' <summary>
    ''' The four TextChanged handlers mirror decimal and hex. The inequality check ends the round
    ''' trip: typing 12 in the decimal box sets the hex box, whose own handler finds 12 already
    ''' present and stops.
    ''' </summary>
    Private Sub TextBoxIntegerDeviceType_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxIntegerDeviceType.TextChanged
        ' make sure the decimal/hex text boxes show the same value
        Dim tmp_intValue As Integer = TextBoxIntegerDeviceType.getIntegerValue()
        If TextBoxHexDeviceType.GetIntValue <> tmp_intValue Then
            TextBoxHexDeviceType.SetIntValue(tmp_intValue)
        End If
    End Sub

    Private Sub TextBoxHexDeviceType_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxHexDeviceType.TextChanged
        ' make sure the decimal/hex text boxes show the same value
        Dim tmp_intValue As Integer = TextBoxHexDeviceType.GetIntValue
        If TextBoxIntegerDeviceType.getIntegerValue <> tmp_intValue Then
            TextBoxIntegerDeviceType.setIntegerValue(tmp_intValue)
        End If
    End Sub

    Private Sub TextBoxIntegerDeviceID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxIntegerDeviceID.TextChanged
        ' make sure the decimal/hex text boxes show the same value
        Dim tmp_intValue As Integer = TextBoxIntegerDeviceID.getIntegerValue()
        If TextBoxHexDeviceID.GetIntValue <> tmp_intValue Then
            TextBoxHexDeviceID.SetIntValue(tmp_intValue)
        End If
    End Sub

    Private Sub TextBoxHexDeviceID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBoxHexDeviceID.TextChanged
        ' make sure the decimal/hex text boxes show the same value
        Dim tmp_intValue As Integer = TextBoxHexDeviceID.GetIntValue
        If TextBoxIntegerDeviceID.getIntegerValue <> tmp_intValue Then
            TextBoxIntegerDeviceID.setIntegerValue(tmp_intValue)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the slot list when the user picks another command, except while the command list
    ''' itself is being refilled.
    ''' </summary>
    Private Sub ComboBoxCaptureCommand_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxCaptureCommand.SelectedIndexChanged
        ' Only call SetLanguageSlotNumber if it is not triggered by SetLanguageCaptureCommand
        If (CommandNumberUpdateInProgress = False) Then
            SetLanguageSlotNumber(Me.AppEnvironment.Language)
        End If
    End Sub

    ''' <summary>
    ''' Load click: starts a read only in Initial. The state changes before ReadFromDevice so that
    ''' the finish handler copies the results into the controls. Timer1 removes the pressed frame
    ''' again later.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        If m_MyState = MyState.Initial Then

            Timer1.Start()
            m_LoadButtonPressed = True
            setLanguageReadButton(Me.AppEnvironment.Language)

            m_MyState = MyState.ReReadingParameters

            Dim ReadParametersArgs(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            ReadParametersArgs(0) = m_Arguments.m_CaptureMode
            ReadParametersArgs(1) = m_Arguments.m_ExpDeviceType
            ReadParametersArgs(2) = m_Arguments.m_SlaveDeviceID
            ReadParametersArgs(3) = m_Arguments.m_SlotNumber
            ReadParametersArgs(4) = m_Arguments.m_SheedTime
            ReadParametersArgs(5) = m_Arguments.m_CaptureCommand
            ReadFromDevice(ReadParametersArgs)
        End If
    End Sub

    ''' <summary>
    ''' Store click: only in Initial. It copies the control values into the argument objects,
    ''' switches to WritingParameters and then hands the arguments to WriteToDevice.
    ''' </summary>
    Private Sub PictureBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

        If m_MyState = MyState.Initial Then

            Timer2.Start()
            m_StoreButtonPressed = True
            setLanguageWriteButton(Me.AppEnvironment.Language)

            m_MyState = MyState.WritingParameters

            ' The mode position is stored as its value, since the two are equal.
            m_Arguments.m_CaptureMode.IntValue = ComboBoxCaptureMode.SelectedIndex

            ' Inverse of the mapping in the read handler. Example: position 3 is stored as 9. With
            ' no selection (-1) the argument keeps its previous command.
            Select Case ComboBoxCaptureCommand.SelectedIndex
                Case 0 : m_Arguments.m_CaptureCommand.IntValue = 1
                Case 1 : m_Arguments.m_CaptureCommand.IntValue = 2
                Case 2 : m_Arguments.m_CaptureCommand.IntValue = 3
                Case 3 : m_Arguments.m_CaptureCommand.IntValue = 9
                Case 4 : m_Arguments.m_CaptureCommand.IntValue = VALUE_CAPTURE_MODE_COMMAND_33
            End Select

            ' Position plus one gives the slot value. Example: the third item is stored as 3.
            m_Arguments.m_SlotNumber.IntValue = ComboBoxSlotNumber.SelectedIndex + 1
            m_Arguments.m_ExpDeviceType.IntValue = TextBoxIntegerDeviceType.getIntegerValue()
            m_Arguments.m_SlaveDeviceID.IntValue = TextBoxIntegerDeviceID.getIntegerValue()
            ' Formatted with the current culture, so the read handler parses it back the same way
            ' within one culture.
            m_Arguments.m_SheedTime.Value = TextBoxDoubleShedTime.getDoubleValue().ToString()

            ' Same order as the read arrays, so positions line up between read and write.
            Dim WriteParameterArgs(5) As IKS.DTM.PrivateFunctions.IFunctionArgument
            WriteParameterArgs(0) = m_Arguments.m_CaptureMode
            WriteParameterArgs(1) = m_Arguments.m_ExpDeviceType
            WriteParameterArgs(2) = m_Arguments.m_SlaveDeviceID
            WriteParameterArgs(3) = m_Arguments.m_SlotNumber
            WriteParameterArgs(4) = m_Arguments.m_SheedTime
            WriteParameterArgs(5) = m_Arguments.m_CaptureCommand

            WriteToDevice(WriteParameterArgs)
        End If
    End Sub

    ''' <summary>
    ''' Any failed transaction returns to Initial, so the buttons work again. The controls are not
    ''' refreshed from the arguments in this case.
    ''' </summary>
    Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        setStateInitial()
    End Sub

    ''' <summary>
    ''' Single-shot: the timer stops at once and the load button is redrawn without its pressed
    ''' frame.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Stop()

        m_LoadButtonPressed = False
        setLanguageReadButton(Me.AppEnvironment.Language)
    End Sub

    ''' <summary>
    ''' Same as Timer1_Tick, for the store button.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Timer2.Stop()

        m_StoreButtonPressed = False
        setLanguageWriteButton(Me.AppEnvironment.Language)
    End Sub

    Private m_NeedSpecialDispose As Boolean
    ''' <summary>
    ''' Refreshes the cursors and tooltips after an update, since the connection may have changed.
    ''' </summary>
    Private Sub UserControlLoop_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        CheckCommunication()
    End Sub

    Private Sub ComboBoxCaptureMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxCaptureMode.SelectedIndexChanged
        calculateVisibility(ComboBoxCaptureMode.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Enables or disables the control according to AppEnvironment.Communication. It starts the
    ''' automatic read only from NotConnected, so a failure during a later read or write, which
    ''' leaves the state in Initial, does not trigger a new read.
    ''' </summary>
    Private Sub CHARTCurrentOutputCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        'Connection state might have changed
        If (Me.AppEnvironment.Communication Is Nothing) Then
            'no communication interface is available
            Me.Enabled = False

        Else
            'Connection is established
            Me.Enabled = True

            If m_MyState = MyState.NotConnected Then
                'if connection failed during read/write then don't try to read parameters automatically
                m_MyState = MyState.InitialReadingParameters
                ReadInitialValues(Me.FunctionArguments)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The tooltip is created in InitializeParameter, so it is disposed here and the reference is
    ''' cleared.
    ''' </summary>
    Private Sub CatchDeviceVariable_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
