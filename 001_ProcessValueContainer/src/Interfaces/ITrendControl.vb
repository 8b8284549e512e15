Imports System.Windows.Forms
Imports JALDETO.Language

Namespace Interfaces
    ''' <summary>
    ''' The interface is used for controls, which should be connected to the internal manager. The interface 
    ''' is used in the Process Values Containing Dialog.
    ''' </summary>
    ''' <remarks>We want to realize in this separated Interface controls, which should be connected to the 
    ''' Data Manager. Reason: The binding of dataManager is very complex, so we need this and other interfaces.
    ''' </remarks>
    Public Interface ITrendControl

        ''' <summary>
        ''' Gives back the control name.
        ''' </summary>
        ''' <value>Name of the control. This name is showed in the menuItem</value>
        ''' <returns>Name of the Control</returns>
        ReadOnly Property ControlName() As String

        ''' <summary>
        ''' Gives back the correspondig Config Control name
        ''' </summary>
        ReadOnly Property ConfigControlName() As String

        ''' <summary>
        ''' Returns the Config Control for this trend control.
        ''' </summary>
        ''' <remarks>Plase initialize this control... you code this new. The control also have to 
        ''' react on language changes</remarks>
        ReadOnly Property ConfigControl() As UserControl

        ''' <summary>
        ''' This is a classic Windows Forms MenuItem, not a ToolStripMenuItem, so it can only be
        ''' placed in a MainMenu or ContextMenu.
        ''' </summary>
        ReadOnly Property ConfigMenu() As MenuItem

        ''' <summary>
        ''' Returns the Group name of Control
        ''' </summary>
        ''' <returns>Name of Group.</returns>
        ReadOnly Property GroupName() As String

        ''' <summary>
        ''' Gives back the information that the control should pop up at Start.
        ''' </summary>
        ReadOnly Property ShowYourselfAtBeginning() As Boolean

        ''' <summary>
        ''' Gives back the information that the configuration Control should be open at start up.
        ''' </summary>
        ReadOnly Property ShowConfigControlAtBeginning() As Boolean

        ''' <summary>
        ''' Gives Back the minimal size, so this can be used with the right 3D - Object
        ''' </summary>
        Function getMinSize() As System.Drawing.Size

        ''' <summary>
        ''' Set the Datamanager.
        ''' </summary>
        ''' <param name="mySorageManager">Normally a internal DataCOntainer. For more realy strong data
        ''' encapsulation this class is bond internally.</param>
        Sub SetStorageManager(ByVal mySorageManager As IDataManager)

        ''' <summary>
        ''' Update your interface to the Current Data
        ''' </summary>
        Sub UpdateToSpecialData()

        ''' <summary>
        ''' Update your Interface to the next Data, if exists. If not, stay where your are.
        ''' </summary>
        ''' <remarks>Could be usefull to introduce a roll out model for the data.</remarks>
        Sub UpdateToNextData()

        ''' <summary>
        ''' Update your Interface to the next Data, if exists. If not, stay where your are.
        ''' </summary>
        ''' <remarks>Could be usefull to introduce a roll out model for the data.</remarks>
        Sub UpdateToPreviousData()

        ''' <summary>
        ''' Only update is allowed, if the current Data Index equals the latest data index
        ''' </summary>
        ''' <remarks>This used if there is a recording data manager. That manager shoul change the 
        ''' </remarks>
        Sub UpdateRecordingData()


        ''' <summary>
        ''' The ConfigControl remarks require that control to react to language changes, so the
        ''' translator passed here is the one the configuration control should use as well.
        ''' </summary>
        Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
    End Interface
End Namespace
