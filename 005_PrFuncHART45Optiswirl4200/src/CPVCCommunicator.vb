Option Strict On
Imports IKS.DTM.HartCommands
Imports IKS.DTM.SharedObjects
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports System.Windows
Imports ProcessValueContainer.Interfaces
Imports DTMDataModel
Imports System.Windows.Forms

''' <summary>
''' CPVCCommunUtilityClass
''' Modul für Ausführung der Transactions im PVC.
''' </summary>
''' <remarks>
''' Transactions werden als CCommunicatorItem an das Communicator übergeben und von dort abgearbeitet.
''' Die Read Transactions werden im TransactionManager gespeichert.
''' </remarks>
Public Class CPVCCommunicator
    Implements ICommunicator


    ''' <summary>
    ''' WithEvents attaches the two handlers below to whatever instance is assigned here.
    ''' Assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents m_Communicator As CCommunicator
    Event DataSetReadingFinished(ByVal a_Data As Object) Implements ICommunicator.DataSetReadingFinished
    Event CommError(ByVal errormsg As String) Implements ICommunicator.CommError

    ''' <summary>
    ''' A configuration control, which is displayed, when the datamodel group is configured.          
    ''' </summary>
    ''' <remarks>Returns always nothing (Nothing in VB.NET)</remarks>
    ''' <value>A UserControl that implements IJaldetoGui, TypeOf UserControl</value>
    ''' <returns>A UserControl that implements IJaldetoGui, TypeOf UserControl (always Nothing in VB.NET)</returns>
    ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements ICommunicator.ConfigControl
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' A menu item, which is displayed in the menu when this datamodel group is selected.
    ''' </summary>
    ''' <remarks>Returns always nothing (Nothing in VB.NET)</remarks>
    ''' <value>A MenuItem that implements MenuItem</value>
    ''' <returns>A MenuItem that implements MenuItem (always Nothing in VB.NET)</returns>
    ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements ICommunicator.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The Names of the Datamodel Groups that are associated with this Communicator.
    ''' </summary>
    ''' <remarks>Returns "PrFunc_Optiswirl4200" and "DTMDataModel"</remarks>
    ''' <value>An array of Strings that contain the Datamodel Names.</value>        
    ''' <returns>An array of Strings that contain the Datamodel Names.</returns>        
    Property DictionaryNames() As String() Implements ICommunicator.DictionaryNames
        Get
            ' The getter builds a new array on every call, and the setter ignores what it is
            ' given, so callers cannot change these names. The bound 1 gives two elements.
            Dim strings(1) As String
            strings(0) = "PrFunc_Optiswirl4200"
            strings(1) = "DTMDataModel"
            Return strings
        End Get
        Set(ByVal value As String())

        End Set
    End Property

    ''' <summary>
    ''' Set the Communication Channel.
    ''' </summary>
    ''' <param name="a_Communication">The Communication Channel. Search in ITMC to make sure that the right item is retrieved.</param>
    ''' <param name="a_args">Optional arguments from Registration of the DTM. Contains DeviceAddress. See the HSP for a description of these arguments.</param>
    Public Sub SetCommunication(ByVal a_Communication As ICommunication, ByVal a_args() As IFunctionArgument) Implements ICommunicator.SetCommunication

        ' Passing Nothing drops the communicator. After that, read and cancel calls do
        ' nothing.
        If (a_Communication Is Nothing) Then
            m_Communicator = Nothing
        Else
            ' An existing communicator is kept, so a different channel passed later is ignored
            ' until Nothing has been passed first.
            If (m_Communicator Is Nothing) Then
                m_Communicator = New CCommunicator(a_Communication, a_args)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Read the DataSets
    ''' </summary>
    Public Function ReadDataSetFromFieldDevice() As Boolean Implements ICommunicator.ReadDataSetFromFieldDevice

        ' With no communicator the function falls through and returns False, the default for
        ' Boolean.
        If Not (m_Communicator Is Nothing) Then
            Return m_Communicator.ReadTrendData()
        End If

    End Function

    ''' <summary>
    ''' Cancel Communcation.
    ''' </summary>
    Public Sub CancelCommunication() Implements ICommunicator.CancelCommunication

        If Not (m_Communicator Is Nothing) Then
            m_Communicator.CancelCommunication()
        End If

    End Sub

    ''' <summary>
    ''' Communication Error
    ''' </summary>
    Private Sub m_Communicator_CommunicationError(ByVal sender As Object, ByVal a_ErrorMsg As String) Handles m_Communicator.CommunicationError

        ' The message is passed on unchanged to the host through the interface event.
        RaiseEvent CommError(a_ErrorMsg)

    End Sub

    ''' <summary>
    ''' Read Out Trend Data
    ''' </summary>
    Private Sub m_Communicator_TrendDataRead(ByVal sender As Object, ByVal a_TrendData As CTrendData) Handles m_Communicator.TrendDataRead
        ' The interface event carries the data as Object, so handlers must cast it back to
        ' CTrendData.
        RaiseEvent DataSetReadingFinished(a_TrendData)
    End Sub

    ''' <summary>
    ''' This method is empty and does not keep the translator passed in.
    ''' </summary>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ICommunicator.SetLanguage
    End Sub

End Class
