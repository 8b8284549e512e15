Imports System.Windows.Forms
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI

Namespace Interfaces

    ''' <summary>
    ''' Contract for the device reader. A True result from ReadDataSetFromFieldDevice only means
    ''' reading is available. The data set itself arrives later through DataSetReadingFinished, and
    ''' failures arrive through CommError as a message key rather than as text.
    ''' </summary>
    Public Interface ICommunicator

        ''' <summary>
        ''' Start Reading Data Set
        ''' </summary>
        ''' <return>returns true, if reading is available, returns false, if not</return>
        Function ReadDataSetFromFieldDevice() As Boolean

        ''' <summary>
        ''' Sets The Communication
        ''' </summary>
        Sub SetCommunication(ByVal a_Communication As ICommunication, ByVal a_args() As IFunctionArgument)

        ''' <summary>
        ''' Stops the Reading
        ''' </summary>
        Sub CancelCommunication()

        ''' <summary>
        ''' Event is raised, when Communicator has read a complete data set.
        ''' </summary>
        Event DataSetReadingFinished(ByVal a_Data As Object)


        ''' <summary>
        ''' Event is raised, when communication has an error
        ''' </summary>
        Event CommError(ByVal a_MessageKey As String)

        Property DictionaryNames() As String()

        ReadOnly Property ConfigControl() As UserControl

        ReadOnly Property ConfigMenu() As MenuItem

        ''' <summary>
        ''' Receives the translator so the texts of ConfigControl and ConfigMenu can follow the
        ''' current language.
        ''' </summary>
        Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator)

    End Interface

End Namespace
