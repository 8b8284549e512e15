' Provides the user interface layer of a simulation function on top of CSimBaseComm, showing a
' headline, a status label and a start/stop button. The display state is held in two fields, the
' simulation flag and the button mode, and UpdateGUI is the only place that writes them to the
' controls. SetLanguage reads the texts from the PrFunc_Optiswirl4200 dictionary and caches them.
' A button click is only re-raised to subclasses as StartStopButtonPressed, while the display
' follows the StateChanged notifications from the base class.
Imports System.Windows.Forms
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI

Friend Class CSimBaseGUI
    Inherits CSimBaseComm

#Region "CSimBaseGUI"

#Region "Constants"

    ''' <summary>
    ''' Index into FunctionArguments whose Value becomes the headline text in UpdateGUI.
    ''' </summary>
    Private Const PARAM_HEADLINE_TEXT As Int32 = 8

    ''' <summary>
    ''' Dictionary keys looked up by SetLanguage; the m_Text fields below keep their English
    ''' defaults until that lookup runs.
    ''' </summary>
    Private Const NAME_SIMULATION_ACTIVE As String = "SimulationActive"
    Private Const NAME_SIMULATION_INACTIVE As String = "SimulationInactive"
    Private Const NAME_SIMULATION_START As String = "SimulationStart"
    Private Const NAME_SIMULATION_STOP As String = "SimulationStop"

#End Region 'Constants

#Region "Variables"

    Private m_TextActive As String = "active"
    Private m_TextInactive As String = "inactive"
    Private m_TextStart As String = "Start"
    Private m_TextStop As String = "Stop"

    ''' <summary>
    ''' Together with m_ButtonState this is the whole display state, and UpdateGUI renders both.
    ''' </summary>
    Private m_SimulationActive As Boolean = False
    Private m_ButtonState As eButtonState = eButtonState.bsStart

#End Region 'Variables

#Region "Constructors / Destructor"

    ''' <summary>
    ''' Only builds the controls and skips MyInitialize, so no colors, translation or headline are
    ''' applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()

        ' Must come after InitializeComponent because it writes to the controls that call creates.
        MyInitialize()
    End Sub

#End Region 'Constructors / Destructor

#Region "Methods"

    Private Sub MyInitialize()

        lbl_Headline.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        pnl_ActionArea.BackColor = ManufacturerInfo.IdentificationAreaBackColor

        ' The dictionary is registered before SetLanguage so that its GetEntry lookups can find
        ' the simulation keys.
        Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        SetLanguage(AppEnvironment.Language)

        ' Runs after SetLanguage so the first render already shows the translated texts.
        UpdateGUI()

    End Sub

    Private Sub UpdateGUI()

        ' The argument is read again on every refresh, so the headline follows its current value.
        lbl_Headline.Text = FunctionArguments(PARAM_HEADLINE_TEXT).Value

        If m_SimulationActive Then
            lbl_Status.Text = m_TextActive
            lbl_Status.BackColor = Color.LightGreen
        Else
            lbl_Status.Text = m_TextInactive
            lbl_Status.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
        End If

        If m_ButtonState = eButtonState.bsStart Then
            btn_StartStop.Text = m_TextStart
        Else
            btn_StartStop.Text = m_TextStop
        End If

    End Sub

    ''' <summary>
    ''' Only refreshes the cached texts; they reach the controls at the next UpdateGUI, for example
    ''' through a property setter or a state change.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        m_TextActive = Translator.GetEntry(NAME_SIMULATION_ACTIVE)
        m_TextInactive = Translator.GetEntry(NAME_SIMULATION_INACTIVE)
        m_TextStart = Translator.GetEntry(NAME_SIMULATION_START)
        m_TextStop = Translator.GetEntry(NAME_SIMULATION_STOP)

    End Sub

    ''' <summary>
    ''' Setting the value redraws at once, so derived code need not call UpdateGUI itself.
    ''' </summary>
    Protected Property SimulationActive() As Boolean
        Get
            Return m_SimulationActive
        End Get
        Set(ByVal Value As Boolean)
            m_SimulationActive = Value
            UpdateGUI()
        End Set
    End Property

    Protected Property ButtonState() As eButtonState
        Get
            Return m_ButtonState
        End Get
        Set(ByVal Value As eButtonState)
            m_ButtonState = Value
            UpdateGUI()
        End Set
    End Property

    Protected Enum eButtonState As Int32
        bsStart = 0
        bsStop = 1
    End Enum

#End Region 'Methods

#Region "GUI Events"

    Protected Event StartStopButtonPressed(ByVal sender As Object, ByVal a_args As EventArgs)

    Private Sub btn_StartStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_StartStop.Click

        RaiseEvent StartStopButtonPressed(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' Maps each communication state to the enabled flag, the status and the button mode. The
    ''' fields are written directly rather than through the properties, so only one UpdateGUI runs
    ''' at the end. For example, ReadyToSetSimulationValue gives an enabled control with status
    ''' active and the Stop text.
    ''' </summary>
    Private Sub CSimBaseGUI_StateChanged(ByVal a_NewState As CSimBaseComm.eState) Handles Me.StateChanged

        Select Case a_NewState

            Case CSimBaseComm.eState.Instanced
                Me.Enabled = False
                m_SimulationActive = False
                m_ButtonState = eButtonState.bsStart

            Case CSimBaseComm.eState.Offline
                Me.Enabled = False
                m_SimulationActive = False
                m_ButtonState = eButtonState.bsStart

            Case CSimBaseComm.eState.OnlineNotInitialized
                Me.Enabled = True
                m_SimulationActive = False
                m_ButtonState = eButtonState.bsStart

            Case CSimBaseComm.eState.InitializeReadDeviceFunctionState, _
                CSimBaseComm.eState.InitializeResetPort
                Me.Enabled = False
                m_SimulationActive = False
                m_ButtonState = eButtonState.bsStart

            Case CSimBaseComm.eState.ReadyToSetSimulationValue
                Me.Enabled = True
                m_SimulationActive = True
                m_ButtonState = eButtonState.bsStop

            ' While values are written or the port is reset, the status stays active with the Stop
            ' text but the control is disabled, so no further click arrives in mid-sequence.
            Case CSimBaseComm.eState.SetSimulationResetPort, _
                CSimBaseComm.eState.SetSimulationWriteControlDeviceFunction, _
                CSimBaseComm.eState.SetSimulationValidateDeviceFunction, _
                CSimBaseComm.eState.SetSimulationWriteSimulationValues, _
                CSimBaseComm.eState.SetSimulationValidateFunctionResult, _
                CSimBaseComm.eState.ResetPort

                Me.Enabled = False
                m_SimulationActive = True
                m_ButtonState = eButtonState.bsStop

            Case CSimBaseComm.eState.FunctionExecutionStopped
                Me.Enabled = False
                m_SimulationActive = False
                m_ButtonState = eButtonState.bsStart

        End Select

        ' States missing from the Select leave the fields and Enabled unchanged, but the display
        ' is still refreshed.
        UpdateGUI()

    End Sub

    ''' <summary>
    ''' Redrawing also re-reads the headline argument after external data has been updated.
    ''' </summary>
    Private Sub CSimBaseGUI_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished

        UpdateGUI()

    End Sub

#End Region 'GUI Events

#End Region 'CSimBaseGUI

End Class
