Imports System.IO
Imports ProcessValueContainer.Interfaces
Imports JALDETO.GUI
Public Class ErrorTrendControl
    Implements ITrendControl

    Private Const GROUP_NAME As String = Nothing
    Private Const CONTROL_NAME As String = "Error Messages"

    Public ReadOnly Property ConfigControlName() As String Implements Interfaces.ITrendControl.ConfigControlName
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Parameter sign if the control shows itselfs at the beginning on the screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowYourselfAtBeginning() As Boolean Implements Interfaces.ITrendControl.ShowYourselfAtBeginning
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Parameter sign if the control shows itselfs at the beginning of troubleshooting mode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowConfigControlAtBeginning() As Boolean Implements Interfaces.ITrendControl.ShowConfigControlAtBeginning
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns the minimum size of the control
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getMinSize() As System.Drawing.Size Implements Interfaces.ITrendControl.getMinSize
        Return Size
    End Function

    Public Sub SetStorageManager(ByVal myStorageManager As Interfaces.IDataManager) Implements Interfaces.ITrendControl.SetStorageManager

    End Sub


    Public ReadOnly Property GroupName() As String Implements Interfaces.ITrendControl.GroupName
        Get
            Return GROUP_NAME
        End Get
    End Property

    ''' <summary>Leave blank if no config menu is required. Therefore add a menu " or _
    ''' change returned value if the Configmenu properties changes.</summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConfigMenu() As System.Windows.Forms.MenuItem Implements Interfaces.ITrendControl.ConfigMenu
        Get
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ControlName() As String Implements Interfaces.ITrendControl.ControlName
        Get
            Return CONTROL_NAME
        End Get
    End Property


    ''' <summary>
    ''' returns the Controls configuration shown as Conifg control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ConfigControl() As System.Windows.Forms.UserControl Implements Interfaces.ITrendControl.ConfigControl
        Get
            Return Nothing
        End Get
    End Property

#Region "Functions needed by the client for accesing some information"

    Public Sub setListBoxErrorWarningText(ByVal name As String)
        ClearToolStripMenuItem.Text = name
    End Sub

    ''' <summary>
    ''' Update control to last dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateToSpecialData() Implements ITrendControl.UpdateToSpecialData

    End Sub

    ''' <summary>
    ''' Moves control to the next dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateToNextData() Implements ITrendControl.UpdateToNextData

    End Sub

    ''' <summary>
    ''' Moves control to the previous dataset
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateToPreviousData() Implements ITrendControl.UpdateToPreviousData

    End Sub

    ''' <summary>
    ''' If recording its possible to update data after recording data
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateRecordingData() Implements ITrendControl.UpdateRecordingData

    End Sub

#End Region ' Functions from the client for accesing some information

#Region "Functions for accessing Frame settings and File"
    ''' <summary>
    ''' Sets common used parameter like language
    ''' </summary>
    ''' <param name="a_Translator"></param>
    ''' <remarks></remarks>
    Public Sub SetLanguage(ByVal a_Translator As CJaldetoPrivateGUITranslator) Implements ITrendControl.SetLanguage

    End Sub
#End Region '"Functions for accessing Frame settings and File"

    Private Sub ClearToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearToolStripMenuItem.Click
        ListBoxErrorWarning.Items.Clear()
        RaiseEvent ErrorMessagesCleared()
    End Sub

    Public Event ErrorMessagesCleared()
End Class
