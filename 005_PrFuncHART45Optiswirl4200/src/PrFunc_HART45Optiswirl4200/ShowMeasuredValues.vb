Imports IKS.DTM.PrivateFunctions
Imports JALDETO.Methods

Namespace PrFunc_HART45Optiswirl4200
    ''' <summary>
    ''' The ShowMeasuredValue-User control provides the showing of the Primary Variable, the
    ''' Secondary Variable, the Tertiary Variable and/or the Quarternary Variable incl. 
    ''' current value, percent range, status flags, label and the corresponding unit.
    ''' </summary>
    ''' <remarks>
    ''' The ShowMeasuredValue-User control consists entirely of the class CMeasurementValue which
    ''' is located in the NAMESPACE JALDETO.Methods within the IEM project. This class
    ''' implements here the JALDETO style guide.
    ''' </remarks>
    <CLSCompliant(False)> Public Class ShowMeasuredValues
        Inherits UserControl
        Implements IExternGUIControl

#Region "Private constants and members of class ShowMeasuredValue"

        ''' <summary>
        ''' After the first 13 arguments, the list continues in groups of 6, one group per device
        ''' variable. Example: four variables give 13 + 4 * 6 = 37 arguments.
        ''' </summary>
        Private Const NUMBER_OF_PARAMETERS_FOR_EACH_DEVICE_VARIABLE As Integer = 6
        ''' <summary>
        ''' The leading current-value and percent-value arguments are always shown.
        ''' </summary>
        Private Const SIZE_OF_CURRENT_VALUE_AND_PERCENT_VALUE_ARGS As Integer = 13

        ''' <summary>
        ''' Created lazily in ExternControl. Close, UpdateDataFromExternalControl and
        ''' UpdateDataToExternalControl use it directly, so ExternControl must have been read first.
        ''' </summary>
        Private m_JALDETOMeasuredValues As CMeasurementValue


        Private m_env As IKS.DTM.PrivateFunctions.IAppEnvironment

        ' Translator
        Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator

        'this array stores the original parameter list, as send by the DTM
        Private m_InitialArgsList() As IKS.DTM.PrivateFunctions.IFunctionArgument


        'this array stores the valid parameters, that must be displayed
        Private m_ValidArgs() As IKS.DTM.PrivateFunctions.IFunctionArgument

#End Region

#Region "Constructor"
        ''' <summary>
        ''' The Constructor 'New' is called during initialization of ShowMeasuredValues.
        ''' </summary>
        ''' <remarks>
        ''' Because of the class inheritage from UserControl, the InitializeComponent routine
        ''' has to be called here.
        ''' </remarks>
        Public Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call

        End Sub
        ''' <summary>
        ''' The constructor 'New' is called whenever an instance of the class should be created.
        ''' </summary>
        ''' <param name="a_args">The array of arguments that should be displayed.</param>
        ''' <param name="a_env">Contains additional information necessary to execute this function.</param>
        ''' <remarks>
        ''' Because of the class inheritage from UserControl, the InitializeComponent routine
        ''' has to be called here.
        ''' </remarks>
        Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call
            InitializeAdditional(a_args, a_env)

        End Sub
#End Region

#Region "Public initialization"
        ''' <summary>
        ''' This routine handles the creation of the ShowMeasuredValue-User control.
        ''' </summary>
        ''' <param name="a_env">Contains additional information necessary to execute this function.</param>
        ''' <param name="a_args">The array of arguments that should be displayed.</param>
        Public Sub InitializeAdditional(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

            m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            m_Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            m_Translator.AddDictionaryFile("DTMDataModel")

            'Store a pointer to the environment
            m_env = a_env

            'Initialize the argument lists

            ReDim m_InitialArgsList(a_args.Length - 1)
            Dim i As Integer
            ' This array is a copy of the caller's array, so later updates replace entries here
            ' without touching the caller's array.
            For i = 0 To a_args.Length - 1
                m_InitialArgsList(i) = a_args(i)
            Next

            'calculate the valid parameters
            CalculateValidArgs(a_args, a_env)


        End Sub
        ''' <summary>
        ''' CalculateValidArgs calculates the valid arguments.
        ''' </summary>
        ''' <param name="a_args">The array of arguments that should be displayed.</param>
        ''' <param name="a_env">Contains additional information necessary to execute this function.</param>
        ''' <remarks>CalculateValidArgs handles all arguments with the parameter flag = 
        ''' IKS_FUNCTION_ARGUMENT_IN. In case of the CURRENT_VALUE or the percent_VALUE
        ''' these arguments will be handled in any case in order to display the PV, SV, QV or
        ''' TV variables even if these variables aren't supported by the specific device.
        ''' </remarks>
        Private Sub CalculateValidArgs(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
            ' Works on m_InitialArgsList, not on its parameters, so that list must be updated
            ' before each call. m_ValidArgs is a new array after every call.
            Dim i, j As Integer
            ReDim m_ValidArgs(SIZE_OF_CURRENT_VALUE_AND_PERCENT_VALUE_ARGS - 1)


            ' The list must hold at least 13 entries.
            For i = 0 To SIZE_OF_CURRENT_VALUE_AND_PERCENT_VALUE_ARGS - 1
                m_ValidArgs(i) = m_InitialArgsList(i)
            Next

            j = SIZE_OF_CURRENT_VALUE_AND_PERCENT_VALUE_ARGS
            ' One pass per group of 6. Everything after the first 13 entries must be whole groups,
            ' since a kept group is copied as a block through i + z.
            For i = SIZE_OF_CURRENT_VALUE_AND_PERCENT_VALUE_ARGS To m_InitialArgsList.Length - 1 Step NUMBER_OF_PARAMETERS_FOR_EACH_DEVICE_VARIABLE

                ' Bit 0 of the ParameterFlags of a group's first argument decides for the whole
                ' group. Example: with four groups and only the second and fourth flagged,
                ' m_ValidArgs ends with 13 + 2 * 6 = 25 entries.
                If (m_InitialArgsList(i).ParameterFlags And 1) = 1 Then
                    ReDim Preserve m_ValidArgs(m_ValidArgs.Length - 1 + NUMBER_OF_PARAMETERS_FOR_EACH_DEVICE_VARIABLE)
                    For z As Integer = 0 To NUMBER_OF_PARAMETERS_FOR_EACH_DEVICE_VARIABLE - 1

                        m_ValidArgs(j) = m_InitialArgsList(i + z)
                        ' j is the next free slot in m_ValidArgs.
                        j += 1
                    Next
                End If

            Next


        End Sub


#End Region

#Region "Implementation of the IECAuxPrivateGUIEx2 interface, used by the HC AuxDevice Functionality"

        ''' <summary>
        ''' AllowedClose is called before the measured values are allowed to close.
        ''' </summary>
        Public Function Close() As Boolean Implements IExternGUIControl.Close
            ' Returns False when the embedded control refuses to close.
            If m_JALDETOMeasuredValues.Close = False Then
                m_env.ShowMessage(m_Translator.GetEntry("MSG_CannotCloseMVControl"), m_Translator.GetEntry("CAP_CannotCloseControl"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Trace.WriteLine("Measured Values close 'True'")
                Return False
            End If
            Trace.WriteLine("Measured Values close 'False'")
            Return True

        End Function


        ''' <summary>
        ''' The property ExternGUIControl returns a reference to the control UserControl (the Me)
        ''' Internally, which is in our case an instance of class CMeasurementValue.
        ''' We access to our 'this' pointer, which holds all values to be displayed.
        ''' </summary>
        Public ReadOnly Property ExternControl() As System.Windows.Forms.Control Implements IKS.DTM.PrivateFunctions.IExternGUIControl.ExternControl
            Get

                ' Built once, from m_ValidArgs as it is at the first read. Later lists reach it
                ' only through the UpdateData methods. Because creation happens once, the handler
                ' is attached only once.
                If m_JALDETOMeasuredValues Is Nothing Then

                    m_JALDETOMeasuredValues = New CMeasurementValue(m_ValidArgs, m_env)

                    AddHandler m_JALDETOMeasuredValues.updateDataEvent, AddressOf OnUpdateDataEvent

                End If

                Return m_JALDETOMeasuredValues

            End Get
        End Property

        ''' <summary>
        ''' If locked=true no parameters are changed by the HC-Family. Therefore the control should not change any of its parameters
        ''' </summary>
        ''' <remarks>
        ''' The default value must be false.
        ''' </remarks>
        Public Property Locked() As Boolean Implements IKS.DTM.PrivateFunctions.IExternGUIControl.Locked
            Get

            End Get
            Set(ByVal Value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' Set the language in the control.
        ''' </summary>
        ''' <param name="a_strLanguage"></param>
        ''' <remarks>
        ''' Do nothing here, all text is done via Trans_ID and the language controlled via DTM
        ''' </remarks>
        Public Sub SetLanguage(ByVal a_strLanguage As String) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.SetLanguage
            ' Before ExternControl has created the embedded control, the call has no effect.
            If m_JALDETOMeasuredValues IsNot Nothing Then
                'Setting Language to the sub device function
                m_JALDETOMeasuredValues.SetLanguage(a_strLanguage)
            End If

        End Sub

        ''' <summary>
        ''' The event UpdateDataEvent is provided by the IJaldetoExternGUIControl interface. It
        ''' is called by the parent object (DTM) when it changes the parameter. It causes
        ''' the control to update its GUI representation.
        ''' </summary>
        ''' <remarks>
        ''' we fire the update event from embedded usercontrol
        ''' </remarks>
        Public Event updateDataEvent(ByVal sender As Object, ByVal a_args As EventArgs) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.updateDataEvent

        Public Sub UpdateDataFromExternalControl(ByVal a_parameters() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.UpdateDataFromExternalControl
            'Be sure, that we've access to our environment
            m_env = a_env

            'The control receives a new array of parameters
            If (m_InitialArgsList.Length = a_parameters.Length) Then

                ' Reached only when the new list has the stored length. A list of another length
                ' is ignored, and the embedded control gets the previous m_ValidArgs again.
                Dim i As Integer
                For i = 0 To a_parameters.Length - 1
                    m_InitialArgsList(i) = a_parameters(i)
                Next
                CalculateValidArgs(a_parameters, a_env)
            End If


            ' we just forward the event from embedeed usercontrol to dll user
            m_JALDETOMeasuredValues.UpdateDataFromExternalControl(m_ValidArgs, m_env)

        End Sub

        Public Sub UpdateDataToExternalControl(ByVal a_parameters() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.UpdateDataToExternalControl
            'Be sure, that we've access to our environment
            m_env = a_env

            'The control receives a new array of parameters
            If (m_InitialArgsList.Length = a_parameters.Length) Then

                ' Same length rule as in UpdateDataFromExternalControl.
                Dim i As Integer
                For i = 0 To a_parameters.Length - 1
                    m_InitialArgsList(i) = a_parameters(i)
                Next
                CalculateValidArgs(a_parameters, a_env)
            End If


            ' we just forward the event from embedeed usercontrol to dll user
            m_JALDETOMeasuredValues.UpdateDataToExternalControl(m_ValidArgs, m_env)

        End Sub

        ''' <summary>
        ''' The event OpenDTMFunctionNodeRequestedEvent is part of the IJaldetoExternGUIControl
        ''' interface. It'a fired by our control whenever it needs to block the GUI
        ''' until another Function has been executed.
        ''' </summary>
        ''' <remarks>
        ''' we fire the event from the usercontrol.
        ''' </remarks>
        Public Event OpenDTMFunctionNodeRequestedEvent(ByVal sender As Object, ByVal a_Args As IKS.DTM.PrivateFunctions.OpenDTMFunctionNodeEventArgs) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.OpenDTMFunctionNodeRequestedEvent

        ''' <summary>
        ''' This is the event the DTM can use to inform the control about the finished 
        ''' asynchronous operation. 
        ''' </summary>
        ''' <param name="a_Result"></param>
        Public Sub OperationCompleted(ByVal a_Result As IKS.DTM.PrivateFunctions.AsyncOperationResult) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.OperationCompleted

        End Sub


        ''' <summary>
        ''' The Event ReadWriteRequestedEvent is part of the implementation of the IJaldetoExternGUIControl
        ''' interface.
        ''' </summary>
        ''' <remarks>
        ''' We fire the event from the usercontrol
        ''' </remarks>
        Public Event ReadWriteRequestedEvent(ByVal sender As Object, ByVal a_Args As IKS.DTM.PrivateFunctions.ReadWriteRequestEventArgs) Implements IKS.DTM.PrivateFunctions.IExternGUIControl.ReadWriteRequestedEvent
        ''' <summary>
        ''' OnUpdaeDataEvent is used to forward the update event to the dll users.
        ''' </summary>
        ''' <remarks>The GUI update handler is not implmemented in this file but embedded in CMeasuredValues.
        ''' The event update handle will fire up the "update" function here.</remarks>
        Sub OnUpdateDataEvent(ByVal sender As Object, ByVal a_args As EventArgs)
            ' Raised with Me as sender, so subscribers see this control rather than the embedded
            ' one.
            RaiseEvent updateDataEvent(Me, New EventArgs)
        End Sub

#End Region

    End Class

End Namespace
