Imports System.IO
Imports Xunit
Imports ProcessValueContainer.CProcessValueContainerMainWindow

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' T1-T3: the process value container opened from the frame as one of the DTM's functions, recording from the device
' stand-in through the 005 plug-ins the data model names; read and driven through the window's own controls.
Public Class ContainerTests
    Inherits FrameTestBase
    Implements IDisposable

    ''' <summary>
    ''' Kept in a field so Dispose can close the opened function even when a test fails partway.
    ''' </summary>
    Private m_Gui As DtmMainLib.GUI.CJaldetoActiveXInterface
    ''' <summary>
    ''' A unique base path with no extension. Tests append extensions such as ".mvr", ".csv",
    ''' ".2.csv", ".bad.mvr" and ".other.mvr", and Dispose removes every file that starts with this
    ''' name and a dot.
    ''' </summary>
    Private ReadOnly m_File As String = Path.Combine(Path.GetTempPath(), "pvc-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Starts the DTM online or offline, creates the GUI control and opens the container as a DTM
    ''' function. CType throws if the function returns any other window type.
    ''' </summary>
    Private Function Open(online As Boolean) As CTrendMainWindow
        StartDtm(online)
        m_Gui = Frame.CreateGuiControl()
        Return CType(m_Gui.OpenFunction(Frame.Dtm, "ProcessValueContainer"), CTrendMainWindow)
    End Function

    ''' <summary>
    ''' The first ToolStrip on the window; the button, record-box and label helpers all search its
    ''' items.
    ''' </summary>
    Private Shared Function Bar(win As CTrendMainWindow) As ToolStrip
        Return win.Controls.OfType(Of ToolStrip)().First()
    End Function

    ''' <summary>
    ''' Matches the exact button text; First throws when no button has it.
    ''' </summary>
    Private Shared Function Button(win As CTrendMainWindow, text As String) As ToolStripButton
        Return Bar(win).Items.OfType(Of ToolStripButton)().First(Function(b) b.Text = text)
    End Function

    ''' <summary>The record number box: the record shown.</summary>
    Private Shared Function RecordNo(win As CTrendMainWindow) As ToolStripTextBox
        Return Bar(win).Items.OfType(Of ToolStripTextBox)().First()
    End Function

    ''' <summary>The index of the latest record, from the label beside the record number box ("/ n").</summary>
    Private Shared Function Latest(win As CTrendMainWindow) As Integer
        ' The label reads "/ n", and Substring(2) drops the "/ " prefix, so "/ 2" gives 2.
        Return CInt(Bar(win).Items.OfType(Of ToolStripLabel)().First(Function(l) l.Text.StartsWith("/ ")).Text.Substring(2))
    End Function

    Private Shared Function ErrorList(win As CTrendMainWindow) As ListBox
        Return CType(Find(win, "ListBoxErrorWarning"), ListBox)
    End Function

    ''' <summary>Records until the latest record has the given index, then stops.</summary>
    Private Shared Sub Record(win As CTrendMainWindow, upTo As Integer)
        ' The first click starts recording and the second stops it, with up to 15000 ms allowed
        ' between them. Recording runs until the stop click, so Latest can pass upTo, and tests
        ' read Latest afterwards instead of relying on upTo.
        Button(win, "Record").PerformClick()
        Assert.True(WaitFor(Function() Latest(win) >= upTo, 15000))
        Button(win, "Record").PerformClick()
    End Sub

    ''' <summary>Clicks Load or Save and answers its file dialog with the file and the filter (1-based).</summary>
    Private Shared Sub LoadOrSave(win As CTrendMainWindow, text As String, file As String, filterIndex As Integer)
        ' The file dialog is modal, so PerformClick below does not return until the dialog closes.
        ' The timer is therefore started first, and its Tick runs on the UI thread every 100 ms
        ' while the dialog is open. The first exact ComboBox takes the filter (1-based index
        ' turned to 0-based), and the second takes the file name.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "DialogForm")
                                   If dialog Is Nothing Then Return
                                   ' Stopped before filling the dialog, so later ticks cannot act
                                   ' on another dialog.
                                   timer.Stop()
                                   Dim boxes = AllControls(dialog).Where(Function(c) c.GetType() Is GetType(ComboBox)).Cast(Of ComboBox)().ToList()
                                   boxes(0).SelectedIndex = filterIndex - 1
                                   boxes(1).Text = file
                                   ' The confirm button is labelled "Open" in the load dialog, so
                                   ' either text is accepted.
                                   AllControls(dialog).OfType(Of Windows.Forms.Button)().First(Function(b) b.Text = text OrElse b.Text = "Open").PerformClick()
                               End Sub
        timer.Start()
        Button(win, text).PerformClick()
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        ' Depth-first walk of the tree: each control is followed by all of its descendants.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Gui IsNot Nothing Then m_Gui.CloseFunction()
        ' The pattern is the file name plus ".*", which also catches the multi-part names such as
        ' ".bad.mvr" and ".2.csv".
        For Each f In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(m_File) & ".*")
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub T1_RecordsTheDevicesMeasuredValuesAndOfflineCannotRecord()
        Dim win = Open(True)
        Record(win, 2)
        ' After recording stops, the record box shows the latest record.
        Assert.Equal(CStr(Latest(win)), RecordNo(win).Text)
        Assert.Empty(ErrorList(win).Items)
        m_Gui.CloseFunction()

        ' Opened again offline, the Record button is disabled.
        Dim offline = Open(False)
        Assert.False(Button(offline, "Record").Enabled)
    End Sub

    <Fact>
    Public Sub T2_StepsThroughTheRecordsAndShowsOneSharedConfiguration()
        Dim win = Open(True)
        Record(win, 2)
        Dim last = Latest(win)
        ' Previous and Next each move by one record, and Go to jumps to the index typed into the
        ' box.
        Button(win, "Previous").PerformClick()
        Assert.Equal(CStr(last - 1), RecordNo(win).Text)
        Button(win, "Next").PerformClick()
        Assert.Equal(CStr(last), RecordNo(win).Text)
        RecordNo(win).Text = "0"
        Button(win, "Go to").PerformClick()
        Assert.Equal("0", RecordNo(win).Text)
        ' The whole control tree holds exactly one configuration control, shared by all records.
        Assert.Single(AllControls(win).Where(Function(c) c.GetType().Name = "CTrendConfigCtrl"))
    End Sub

    <Fact>
    Public Sub T3_ARecordSavedAsMvrLoadsBackEqualAndTheCsvHasAHeaderAndALinePerRecord()
        Dim win = Open(True)
        Record(win, 2)
        ' Record indexes start at 0, so a latest index of 2 means 3 records.
        Dim count = Latest(win) + 1
        LoadOrSave(win, "Save", m_File & ".mvr", 1)
        LoadOrSave(win, "Save", m_File & ".csv", 2)
        Dim lines = File.ReadAllLines(m_File & ".csv")
        ' The CSV has a header of 26 fields plus one line per record, for count + 1 lines in all.
        ' Its first and last record lines must differ in their first field.
        Assert.Equal(26, lines(0).Split(";"c).Length)
        Assert.StartsWith("Volume Flow in [", lines(0))
        Assert.Contains("Gross Power in [kW]", lines(0))
        Assert.Equal(count + 1, lines.Length)
        Assert.NotEqual(lines(1).Split(";"c)(0), lines(count).Split(";"c)(0))

        ' More records are added so the load can be seen replacing them: loading the saved file
        ' brings back indexes 0 to count - 1.
        Record(win, count + 1)
        LoadOrSave(win, "Load", m_File & ".mvr", 1)
        Assert.Equal(count - 1, Latest(win))
        ' Saving the loaded records as CSV again must give the same lines as the first CSV.
        LoadOrSave(win, "Save", m_File & ".2.csv", 2)
        Assert.Equal(lines, File.ReadAllLines(m_File & ".2.csv"))

        ' A file that is no record file leaves the records as they are (its error box is closed).
        File.WriteAllText(m_File & ".bad.mvr", "no record file")
        ' Closes the error box that the failed load shows. It ticks during the modal load just as
        ' the dialog filler does, and stops itself at the first box it closes.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    Dim box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    If box Is Nothing Then Return
                                    closer.Stop()
                                    box.Close()
                                End Sub
        closer.Start()
        LoadOrSave(win, "Load", m_File & ".bad.mvr", 1)
        Assert.Equal(count - 1, Latest(win))

        ' So does a record file that holds other types than the trend data.
        Using other = File.Create(m_File & ".other.mvr")
            ' Writes a valid binary-formatter stream that holds a Version array instead of trend
            ' data.
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(other, New Object() {New Version(1, 0)})
        End Using
        closer.Start()
        LoadOrSave(win, "Load", m_File & ".other.mvr", 1)
        ' Stopped here in case no box appeared for this load.
        closer.Stop()
        Assert.Equal(count - 1, Latest(win))
    End Sub

    <Fact>
    Public Sub ACommunicationErrorIsListedAndCountedAgainstTheRetries()
        Dim win = Open(True)
        ' NumericUpDown1 is set to 1 before recording. When the device stops answering, recording
        ' ends on its own and the list holds two entries, each ending in "ErrorAsyncEvent".
        CType(Find(win, "NumericUpDown1"), NumericUpDown).Value = 1
        Dim record = Button(win, "Record")
        record.PerformClick()
        Assert.True(WaitFor(Function() Latest(win) >= 0, 15000))
        Frame.Device.Answering = False
        Assert.True(WaitFor(Function() Not record.Checked, 15000))
        Assert.Equal(2, ErrorList(win).Items.Count)
        Assert.All(ErrorList(win).Items.Cast(Of String)(), Sub(m) Assert.EndsWith("ErrorAsyncEvent", m))

        ' The same while the NE107 status is read (its mapping item no longer answers).
        m_Gui.CloseFunction()
        win = Open(True)
        CType(Find(win, "NumericUpDown1"), NumericUpDown).Value = 1
        ' The device's value for PVC_NE107Mapping is cleared, so the same two errors arise while
        ' the NE107 status is read.
        Frame.Device.SetValue("PVC_NE107Mapping", Nothing)
        record = Button(win, "Record")
        record.PerformClick()
        Assert.True(WaitFor(Function() Not record.Checked, 15000))
        Assert.Equal(2, ErrorList(win).Items.Count)
    End Sub

    <Fact>
    Public Sub EventsOfGroupsNotFixedMappedCountAsFailuresInTheErrorList()
        ' The event index is found by name and then asked for its category. First throws if the
        ' name is missing. "Flow above range" must give &H80 and "Simulation active" must give 16.
        Dim events = New PrFunc_HART45Optiswirl4200.NE107.CErrorTrendNE107(InstallPath).GetNe107EventNames()
        Dim category = Function(name As String) events.GetErrorCategory(Enumerable.Range(0, events.GetSize()).First(Function(i) events.GetEventName(i) = name))
        Assert.Equal(&H80, CInt(category("Flow above range")))
        Assert.Equal(16, CInt(category("Simulation active")))
    End Sub
End Class
