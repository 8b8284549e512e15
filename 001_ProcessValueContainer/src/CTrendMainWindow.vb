Namespace CProcessValueContainerMainWindow

    ''' <summary>
    ''' The process value container, opened as one of the DTM's functions. Its arguments are the items
    ''' the communicator reads, followed by the plug-ins the data model names (NAME = ICommunicator,
    ''' ILoadSave or ITrendControl, VALUE = "class, assembly"). It records each data set the
    ''' communicator reads into its own data manager, shows it in the trend controls, steps through the
    ''' records and loads and saves them.
    ''' </summary>
    Public Class CTrendMainWindow
        Inherits CJaldetoAuxPrivateGUI

        ''' <summary>
        ''' Together with FILE_EXTENSION and m_Folder, this names the data manager's record files in
        ''' the constructor. Close passes the same three values to RemoveAllDataAsynchron, so they
        ''' must match.
        ''' </summary>
        Private Const FILE_NAME As String = "Record"
        Private Const FILE_EXTENSION As String = "dat"

        Private WithEvents m_DataManager As CDataManager
        Private WithEvents m_Communicator As ICommunicator
        Private m_LoadSave As ILoadSave
        Private m_CommArgs As IFunctionArgument()
        ''' <summary>
        ''' Every trend the window drives, with the error list first. Each loop that notifies trends
        ''' walks this list, so the error list is notified too.
        ''' </summary>
        Private ReadOnly m_Trends As New List(Of ITrendControl)
        ''' <summary>
        ''' One entry per trend, in m_Trends order, pairing its View menu item with the trend. Index
        ''' 0 is therefore the error list's item, which AddError relies on.
        ''' </summary>
        Private ReadOnly m_MenuItems As New List(Of CContainerToolStripItemGroupAndTrendControl)
        Private ReadOnly m_ErrorList As New ErrorTrendControl
        Private m_CommControl As CommunicationControl
        Private m_Folder As String
        Private WithEvents m_Timer As New System.Windows.Forms.Timer With {.Interval = 1000}
        ''' <summary>
        ''' A value of -1 means errors never stop recording; see m_Communicator_CommError for how
        ''' the limit is applied.
        ''' </summary>
        Private m_MaxRetries As Integer = -1
        ''' <summary>
        ''' Counts errors in a row: it is reset when recording starts and after each data set read
        ''' successfully.
        ''' </summary>
        Private m_ErrorCount As Integer
        Private WithEvents m_Record, m_Previous, m_Next, m_GoTo, m_Load, m_Save As ToolStripButton
        Private ReadOnly m_RecordNo As New ToolStripTextBox With {.AutoSize = False, .Width = 50, .BorderStyle = BorderStyle.FixedSingle}
        Private ReadOnly m_LatestNo As New ToolStripLabel
        Private WithEvents m_TrendPanel As New Panel With {.Dock = DockStyle.Fill}

        ''' <summary>The DTM function that opens the container.</summary>
        Public Shared Function Start(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
            Return New CTrendMainWindow(a_args, a_env)
        End Function

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            ' Arguments named none of the three plug-in names are kept in order and handed to the
            ' communicator each time recording starts.
            Dim items As New List(Of IFunctionArgument)
            ' The error list is added before any plug-in trend, so it is first in m_Trends and
            ' therefore also in m_MenuItems.
            m_Trends.Add(m_ErrorList)
            For Each arg As IFunctionArgument In a_args
                Select Case arg.Name
                    Case "ICommunicator" : m_Communicator = CType(CreatePlugIn(arg.Value), ICommunicator)
                    Case "ILoadSave" : m_LoadSave = CType(CreatePlugIn(arg.Value), ILoadSave)
                    Case "ITrendControl" : m_Trends.Add(CType(CreatePlugIn(arg.Value), ITrendControl))
                    Case Else : items.Add(arg)
                End Select
            Next
            m_CommArgs = items.ToArray()

            ' Each window gets its own folder under the temp path, named by a new GUID in N format
            ' (32 hex digits, no hyphens), so two open containers never share record files.
            m_Folder = IO.Path.Combine(IO.Path.Combine(IO.Path.GetTempPath(), "ProcessValueContainer"), Guid.NewGuid().ToString("N"))
            m_DataManager = New CDataManager(m_Folder, FILE_NAME, FILE_EXTENSION, a_env.PrivateDialogEnabled)
            ' The communicator's dictionaries are loaded before any SetLanguage call, so the keys
            ' it later raises through CommError can be found by Translator.GetEntry.
            For Each dictionary As String In m_Communicator.DictionaryNames
                Translator.AddDictionaryFile(dictionary)
            Next
            m_Communicator.SetLanguage(Translator)
            m_LoadSave.SetLanguage(Translator)

            Dim bar As New ToolStrip With {.BackgroundImage = My.Resources.ButtonBackground}
            ' CheckOnClick makes the button's checked state the recording state, and it is enabled
            ' only when the environment has a communication. Unchecking it from code (too many
            ' errors, Close) stops recording exactly like a click.
            m_Record = New ToolStripButton("Record", My.Resources.Button1) With {.CheckOnClick = True, .Enabled = a_env.Communication IsNot Nothing}
            m_Previous = New ToolStripButton("Previous", My.Resources.Button2)
            m_Next = New ToolStripButton("Next", My.Resources.Button3)
            m_GoTo = New ToolStripButton("Go to", My.Resources.Button4)
            m_Load = New ToolStripButton("Load", My.Resources.Button5)
            m_Save = New ToolStripButton("Save", My.Resources.Button6)
            Dim view As New ToolStripDropDownButton("View", My.Resources.Button7)
            bar.Items.AddRange(New ToolStripItem() {m_Record, New ToolStripSeparator, m_Previous, m_Next, m_RecordNo, m_LatestNo, m_GoTo, New ToolStripSeparator, m_Load, m_Save, New ToolStripSeparator, view})
            m_RecordNo.TextBox.MinimumSize = New Size(m_RecordNo.Width, 0) ' the box itself, not only its item, as wide as a three-digit record number

            Dim configPanel As New Panel With {.Dock = DockStyle.Left, .Width = 230, .AutoScroll = True}
            ' Docking is laid out in reverse z-order and each Add puts the control at the back. So
            ' the bar docks first at the top, the config panel next at the left, and the trend
            ' panel, added first, fills the rest; reordering these calls changes the layout.
            Controls.Add(m_TrendPanel)
            Controls.Add(configPanel)
            Controls.Add(bar)

            ' Each trend gets its data manager before its language: the trends build their shared
            ' configuration control in SetStorageManager and translate it in SetLanguage.
            For Each trend As ITrendControl In m_Trends
                trend.SetStorageManager(m_DataManager)
                trend.SetLanguage(Translator)
                Dim ctrl As Control = CType(trend, Control)
                AddOnTop(m_TrendPanel, ctrl)
                ctrl.Visible = trend.ShowYourselfAtBeginning
                ' The menu item starts checked exactly when the trend starts visible, so the menu
                ' and the visibility agree from the start.
                Dim item As New ToolStripMenuItem(trend.ControlName) With {.CheckOnClick = True, .Checked = ctrl.Visible}
                AddHandler item.CheckedChanged, AddressOf MenuItem_CheckedChanged
                m_MenuItems.Add(New CContainerToolStripItemGroupAndTrendControl(item, trend))
                GroupMenu(view, trend.GroupName).DropDownItems.Add(item)
                ' Trends may return the same config control. It is added, and its start visibility
                ' set, only by the first trend that returns it.
                If trend.ConfigControl IsNot Nothing AndAlso Not configPanel.Controls.Contains(trend.ConfigControl) Then
                    AddOnTop(configPanel, trend.ConfigControl)
                    trend.ConfigControl.Visible = trend.ShowConfigControlAtBeginning
                End If
            Next
            m_CommControl = New CommunicationControl(Me)
            ' Added after every trend's config control, so it sits below all of them in the left
            ' panel.
            AddOnTop(configPanel, m_CommControl)
            m_CommControl.BringToFront()
            m_CommControl.setNumericUpDownIntervalTimeSeconds(1)
            ShowRecordNo()
        End Sub

        Private Function CreatePlugIn(ByVal a_TypeAndAssembly As String) As Object
            ' The value is "class, assembly": the part before the first comma is the type name,
            ' and the second part is the assembly file name without .dll, looked up in the
            ' application path. A value without a comma throws IndexOutOfRangeException.
            Dim parts() As String = a_TypeAndAssembly.Split(","c)
            Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppEnvironment.AppPath, parts(1).Trim() & ".dll"))
            ' The True argument makes an unknown type name throw instead of returning Nothing.
            Return Activator.CreateInstance(asm.GetType(parts(0).Trim(), True))
        End Function

        Private Shared Sub AddOnTop(ByVal a_Parent As Control, ByVal a_Ctrl As Control)
            ' Front controls are docked last, so each control added here lands below those added
            ' before it; controls stack top to bottom in the order added.
            a_Ctrl.Dock = DockStyle.Top
            a_Parent.Controls.Add(a_Ctrl)
            a_Ctrl.BringToFront()
        End Sub

        Private Shared Function GroupMenu(ByVal a_View As ToolStripDropDownButton, ByVal a_Group As String) As ToolStripDropDownItem
            ' A trend with no group goes straight under View. Otherwise the first View item with
            ' the group's text is reused, or a new submenu is made, so two trends in group "X"
            ' share one submenu.
            If a_Group Is Nothing Then Return a_View
            For Each item As ToolStripItem In a_View.DropDownItems
                If item.Text = a_Group Then Return CType(item, ToolStripDropDownItem)
            Next
            Dim group As New ToolStripMenuItem(a_Group)
            a_View.DropDownItems.Add(group)
            Return group
        End Function

        Private Sub MenuItem_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
            For Each pair As CContainerToolStripItemGroupAndTrendControl In m_MenuItems
                ' The sender is matched by reference to find the trend whose menu item changed.
                If pair.m_ToolStripGroup Is sender Then CType(pair.m_MyTrendControl, Control).Visible = pair.m_ToolStripGroup.Checked
            Next
            ArrangeTrends()
        End Sub

        ''' <summary>The trends shown share the height of the window.</summary>
        Private Sub ArrangeTrends() Handles m_TrendPanel.Resize
            ' Hidden trends get the height too, and Math.Max keeps the division valid when nothing
            ' is shown. Example: a 600-pixel panel with 3 checked items gives each trend 200
            ' pixels; with none checked, each gets 600.
            Dim shown As Integer = m_MenuItems.Where(Function(p) p.m_ToolStripGroup.Checked).Count()
            For Each pair As CContainerToolStripItemGroupAndTrendControl In m_MenuItems
                CType(pair.m_MyTrendControl, Control).Height = m_TrendPanel.ClientSize.Height \ Math.Max(1, shown)
            Next
        End Sub

        ''' <summary>Called by the communication control: the recording interval in ms (1 = as fast as possible).</summary>
        Public Sub SetRecordingTimerInterval(ByVal a_Milliseconds As Double)
            ' CInt rounds to the nearest integer, with halves going to even: 1.5 and 2.5 both give
            ' 2.
            m_Timer.Interval = CInt(a_Milliseconds)
        End Sub

        ''' <summary>Called by the communication control: the errors in a row that stop recording (-1 = never).</summary>
        Public Sub SetMaxCommunicationRetries(ByVal a_Retries As Integer)
            m_MaxRetries = a_Retries
        End Sub

        Private Sub m_Record_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_Record.CheckedChanged
            If m_Record.Checked Then
                ' Only errors since this start count toward m_MaxRetries. The communication is set
                ' before the timer starts, so the first read, one interval later, finds it ready.
                m_ErrorCount = 0
                m_Communicator.SetCommunication(AppEnvironment.Communication, m_CommArgs)
                m_Timer.Start()
            Else
                ' The timer stops first, so no tick asks for a read after the communication is
                ' cancelled.
                m_Timer.Stop()
                m_Communicator.CancelCommunication()
            End If
        End Sub

        Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
            ' Each tick asks for one data set. The window reacts to the outcome in the
            ' DataSetReadingFinished and CommError handlers.
            m_Communicator.ReadDataSetFromFieldDevice()
        End Sub

        Private Sub m_Communicator_DataSetReadingFinished(ByVal a_Data As Object) Handles m_Communicator.DataSetReadingFinished
            ' A success resets the count, so only errors in a row can stop recording.
            m_ErrorCount = 0
            m_DataManager.AddNewData(a_Data)
            ' The view follows the recording: the current index jumps to the newest data set
            ' before the trends update.
            m_DataManager.SetCurrentDataIndex(m_DataManager.GetLatestDataIndex())
            For Each trend As ITrendControl In m_Trends
                trend.UpdateRecordingData()
            Next
            ShowRecordNo()
        End Sub

        Private Sub m_Communicator_CommError(ByVal a_MessageKey As String) Handles m_Communicator.CommError
            m_ErrorCount += 1
            AddError(Translator.GetEntry(a_MessageKey))
            ' With -1, recording never stops. With 3, the fourth error in a row unchecks the
            ' Record button, and its CheckedChanged handler then stops the timer and cancels the
            ' communication.
            If m_MaxRetries <> -1 AndAlso m_ErrorCount > m_MaxRetries Then m_Record.Checked = False
        End Sub

        Private Sub m_DataManager_ErrorOccured(ByVal myError As String) Handles m_DataManager.ErrorOccured
            AddError(myError)
        End Sub

        Private Sub AddError(ByVal a_Text As String)
            m_ErrorList.ListBoxErrorWarning.Items.Add(DateTime.Now.ToString() & "  " & a_Text)
            ' Checking the error list's item (index 0, see the constructor) runs
            ' MenuItem_CheckedChanged, which shows the list and rearranges the trends. If the item
            ' is already checked, nothing changes.
            m_MenuItems(0).m_ToolStripGroup.Checked = True
        End Sub

        Private Sub ShowRecordNo()
            ' The box shows the current index and the label the latest one, for example 3 and "/
            ' 7". Any text typed into the box is replaced.
            m_RecordNo.Text = m_DataManager.GetCurrentIndex().ToString()
            m_LatestNo.Text = "/ " & m_DataManager.GetLatestDataIndex().ToString()
        End Sub

        Private Sub m_Previous_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Previous.Click
            ' The trends step only when the data manager reports that the index moved. The number
            ' is refreshed either way.
            If m_DataManager.DecreaseSpecialDataIndex() Then
                For Each trend As ITrendControl In m_Trends
                    trend.UpdateToPreviousData()
                Next
            End If
            ShowRecordNo()
        End Sub

        Private Sub m_Next_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Next.Click
            If m_DataManager.IncreaseSpecialDataIndex() Then
                For Each trend As ITrendControl In m_Trends
                    trend.UpdateToNextData()
                Next
            End If
            ShowRecordNo()
        End Sub

        Private Sub m_GoTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_GoTo.Click
            Dim index As Integer
            ' Text that is not an integer, or an index the data manager refuses, leaves the trends
            ' unchanged. ShowRecordNo then puts the actual current index back into the box.
            If Integer.TryParse(m_RecordNo.Text, index) AndAlso m_DataManager.SetCurrentDataIndex(index) Then UpdateToSpecialData()
            ShowRecordNo()
        End Sub

        Private Sub UpdateToSpecialData()
            For Each trend As ITrendControl In m_Trends
                trend.UpdateToSpecialData()
            Next
        End Sub

        Private Sub m_DataManager_DataSetChangedByRemovingDataSynchron() Handles m_DataManager.DataSetChangedByRemovingDataSynchron
            UpdateToSpecialData()
        End Sub

        Private Sub m_DataManager_DataLoadedFromFile() Handles m_DataManager.DataLoadedFromFile
            ' After a load, the view jumps to the newest record, just as it does after a recorded
            ' data set.
            m_DataManager.SetCurrentDataIndex(m_DataManager.GetLatestDataIndex())
            UpdateToSpecialData()
        End Sub

        Private Sub m_Load_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Load.Click
            Using dlg As New OpenFileDialog With {.Filter = m_LoadSave.LoadFilter, .InitialDirectory = m_LoadSave.LoadDefaultpath}
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    m_LoadSave.Load(m_DataManager, dlg.FileName, dlg.FilterIndex)
                    ShowRecordNo()
                End If
            End Using
        End Sub

        Private Sub m_Save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_Save.Click
            Using dlg As New SaveFileDialog With {.Filter = m_LoadSave.SaveFilter, .InitialDirectory = m_LoadSave.SaveDefaultpath,
                                                  .FileName = m_LoadSave.DefaultFileName, .DefaultExt = m_LoadSave.DefaultFileType}
                If dlg.ShowDialog(Me) = DialogResult.OK Then m_LoadSave.Save(m_DataManager, dlg.FileName, dlg.FilterIndex)
            End Using
        End Sub

        Public Overrides Function Close() As Boolean
            ' Unchecking Record stops the timer and cancels the communication before the load/save
            ' plug-in is disposed and this window's record files are removed.
            m_Record.Checked = False
            m_LoadSave.Dispose()
            m_DataManager.RemoveAllDataAsynchron(m_Folder, FILE_NAME, FILE_EXTENSION)
            Return MyBase.Close()
        End Function

    End Class

End Namespace
