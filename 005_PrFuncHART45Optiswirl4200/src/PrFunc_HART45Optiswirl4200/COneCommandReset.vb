Namespace PrFunc_HART45Optiswirl4200
<CLSCompliant(False)> _
Partial Public Class COneCommandReset
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

#Region "Private types"
    Private Enum MyState
        WaitingForUserInput = 0
        PerformingReset = &H1
    End Enum
#End Region

#Region "Fields"
    Private m_MyState As MyState
    Private m_Tooltip As ToolTip

    'Function argument indexes
    Private Const HEADLINE_TEXT_INDEX As Integer = 0
    ''' <summary>
    ''' Indexes 0 to 4 are read without a length check, so FunctionArguments needs at least five
    ''' entries; index 5 (help text) is optional.
    ''' </summary>
    Private Const RESET_FUNCTION_NAME_TEXT_INDEX As Integer = 1
    Private Const BUTTON_PERFORM_ACTION_TEXT_INDEX As Integer = 2
    Private Const MESSAGE_DEVICE_NOT_CONNECTED_INDEX As Integer = 3
    Private Const COMMUNICATION_ABORT_PARAMETER_INDEX As Integer = 4
    Private Const HELP_TEXT_INDEX As Integer = 5

    'Text parameters
    Private m_DeviceNotConnectedText As String = ""

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region "Initialization"
    ''' <summary>
    ''' Standard constructor as defined by Dtmtools description
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks>verified</remarks>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        'get language etc
        Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        Me.Translator.AddDictionaryFile("DTMDataModel")

        ' This must run before SetLanguage, which uses the tooltip created here.
        InitializeParameter()
        ' The language is set before the connection check, so the not-connected message is shown
        ' translated and not as an empty string.
        SetLanguage(Me.AppEnvironment.Language)

        'If the communication does not exist, disable the gui
        If Me.ICommunication Is Nothing Then
            Me.Enabled = False
            a_env.ShowMessage(m_DeviceNotConnectedText, "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        End If
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Enable button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EnableButton()
        Button1PerformReset.Enabled = True
    End Sub

    ''' <summary>
    ''' Disable button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisableButton()
        Button1PerformReset.Enabled = False
    End Sub

    ''' <summary>
    ''' This subroutine takes care of the initialization of the GUI's colors, state and tooltip
    ''' </summary>
    ''' <remarks>transition of GUI state</remarks>
    Private Sub InitializeParameter()

        Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
        Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

        m_MyState = MyState.WaitingForUserInput
        m_Tooltip = New ToolTip()

    End Sub
#End Region

#Region "Overrides SetLanguage"
    ''' <summary>
    ''' overrides
    ''' </summary>
    ''' <param name="a_strLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        'Class to set language in parent class
        MyBase.SetLanguage(a_strLanguage)

        'Translate the Labels, Etc
        LabelHeadline.Text = Me.Translator.GetEntry(FunctionArguments(HEADLINE_TEXT_INDEX).Value)
        Label1RestFunctionName.Text = Me.Translator.GetEntry(FunctionArguments(RESET_FUNCTION_NAME_TEXT_INDEX).Value)

        'retrieve language dependent message parameters
        m_DeviceNotConnectedText = Me.Translator.GetEntry(FunctionArguments(MESSAGE_DEVICE_NOT_CONNECTED_INDEX).Value)

        'translate button name
        Button1PerformReset.Text = Me.Translator.GetEntry(FunctionArguments(BUTTON_PERFORM_ACTION_TEXT_INDEX).Value)

        ' Tooltips
        If FunctionArguments.Length > HELP_TEXT_INDEX Then
            ' Clears the tooltips of an earlier SetLanguage call, so a language change leaves no
            ' old text behind.
            m_Tooltip.RemoveAll()
            ' 15000 ms keeps the help text visible for 15 seconds.
            m_Tooltip.AutoPopDelay = 15000
            m_Tooltip.SetToolTip(Label1RestFunctionName, Me.Translator.GetEntry(FunctionArguments(HELP_TEXT_INDEX).Value))
            m_Tooltip.SetToolTip(Button1PerformReset, Me.Translator.GetEntry(FunctionArguments(HELP_TEXT_INDEX).Value))
        End If
    End Sub


#End Region

#Region "Class State Interaction Mechanisms"

    ''' <summary>
    ''' Button handler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Button1PerformReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click

        'click only allowed in waiting state, so it forbids re-entering by series of clicks
        If m_MyState = MyState.WaitingForUserInput Then
            DisableButton()
            AbortPendingEditSession()
        End If

    End Sub

    ''' <summary>
    ''' OnUpdateDataToExternalControlFinished
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnUpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        ' Each finished data update sets the enabled state again from the current communication,
        ' so a control disabled in the constructor can become enabled later.
        If Me.AppEnvironment.Communication Is Nothing Then
            Me.Enabled = False
        Else
            Me.Enabled = True
        End If
    End Sub
#End Region

#Region "Communication & Transaction Handling"

    Private Sub AbortPendingEditSession()
        ' The state is set before the write, so a finished event raised during or after
        ' WriteToDevice finds PerformingReset and re-enables the button.
        m_MyState = MyState.PerformingReset
        Dim a_InitSequenceArguments(0) As IKS.DTM.PrivateFunctions.IFunctionArgument
        ' The write sends one argument, the abort parameter at index 4.
        a_InitSequenceArguments(0) = FunctionArguments(COMMUNICATION_ABORT_PARAMETER_INDEX)
        WriteToDevice(a_InitSequenceArguments)
    End Sub

    Private Sub OnCommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_MyState = MyState.WaitingForUserInput
        EnableButton()
    End Sub

    Private Sub OnCommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' Only a reset started by this control re-enables the button; transactions finished while
        ' waiting leave the button as it is.
        If m_MyState = MyState.PerformingReset Then
            EnableButton()
            m_MyState = MyState.WaitingForUserInput
        End If
    End Sub
#End Region

    Private Sub COneCommandReset_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If m_Tooltip IsNot Nothing Then
            m_Tooltip.Dispose()
            m_Tooltip = Nothing
        End If
    End Sub
End Class
End Namespace
