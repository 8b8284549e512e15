Imports System.IO
Imports Xunit
Imports ProcessValueContainer.CProcessValueContainerMainWindow

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' T1-T3: the process value container opened from the frame as one of the DTM's functions, recording from the device
' stand-in through the 005 plug-ins the data model names.
Public Class ContainerTests
    Inherits FrameTestBase
    Implements IDisposable

    Private m_Gui As DtmMainLib.GUI.CJaldetoActiveXInterface
    Private ReadOnly m_File As String = Path.Combine(Path.GetTempPath(), "pvc-" & Guid.NewGuid().ToString("N"))

    Private Function Open(online As Boolean) As CTrendMainWindow
        StartDtm(online)
        m_Gui = Frame.CreateGuiControl()
        Return CType(m_Gui.OpenFunction(Frame.Dtm, "ProcessValueContainer"), CTrendMainWindow)
    End Function

    Private Shared Function Button(win As CTrendMainWindow, text As String) As ToolStripButton
        Return win.Controls.OfType(Of ToolStrip)().First().Items.OfType(Of ToolStripButton)().First(Function(b) b.Text = text)
    End Function

    ''' <summary>Records until the latest record has the given index, then stops.</summary>
    Private Shared Sub Record(win As CTrendMainWindow, latest As Integer)
        Button(win, "Record").PerformClick()
        Assert.True(WaitFor(Function() win.Records.GetLatestDataIndex() >= latest, 15000))
        Button(win, "Record").PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Gui IsNot Nothing Then m_Gui.CloseFunction()
        For Each f In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(m_File) & ".*")
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub T1_RecordsTheDevicesMeasuredValuesAndOfflineCannotRecord()
        Dim win = Open(True)
        Record(win, 2)
        Dim first = win.Records.GetDataByIndex(0), latest = win.Records.GetDataByIndex(2)
        Assert.NotEqual(first.MeasurementValues.VolumeFlowValue, latest.MeasurementValues.VolumeFlowValue)
        Assert.Equal(Double.Parse(Frame.Device.GetValue("PVC_Temperature1"), Globalization.CultureInfo.InvariantCulture), CDbl(latest.MeasurementValues.Temp1Value))
        Assert.Empty(win.ErrorMessages)
        m_Gui.CloseFunction()

        Dim offline = Open(False)
        Assert.False(Button(offline, "Record").Enabled)
    End Sub

    <Fact>
    Public Sub T2_StepsThroughTheRecordsAndShowsOneSharedConfiguration()
        Dim win = Open(True)
        Record(win, 2)
        Dim latest = win.Records.GetLatestDataIndex()
        Assert.Equal(latest, win.Records.GetCurrentIndex())
        Button(win, "Previous").PerformClick()
        Assert.Equal(latest - 1, win.Records.GetCurrentIndex())
        Button(win, "Next").PerformClick()
        Assert.Equal(latest, win.Records.GetCurrentIndex())
        win.Controls.OfType(Of ToolStrip)().First().Items.OfType(Of ToolStripTextBox)().First().Text = "0"
        Button(win, "Go to").PerformClick()
        Assert.Equal(0, win.Records.GetCurrentIndex())
        Assert.Single(AllControls(win).Where(Function(c) c.GetType().Name = "CTrendConfigCtrl"))
    End Sub

    Private Shared Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    <Fact>
    Public Sub T3_ARecordSavedAsMvrLoadsBackEqualAndTheCsvHasAHeaderAndALinePerRecord()
        Dim win = Open(True)
        Record(win, 2)
        Dim count = win.Records.GetLatestDataIndex() + 1
        Dim stamp = win.Records.GetDataByIndex(1).TimeStamp
        win.SaveRecords(m_File & ".mvr", 1)
        win.SaveRecords(m_File & ".csv", 2)
        Dim lines = File.ReadAllLines(m_File & ".csv")
        Assert.Equal(26, lines(0).Split(";"c).Length)
        Assert.StartsWith("Volume Flow in [", lines(0))
        Assert.Equal(count + 1, lines.Length)

        Record(win, count + 1)
        win.LoadRecords(m_File & ".mvr", 1)
        Assert.Equal(count - 1, win.Records.GetLatestDataIndex())
        Assert.Equal(stamp, win.Records.GetDataByIndex(1).TimeStamp)
        win.SaveRecords(m_File & ".2.csv", 2)
        Assert.Equal(lines, File.ReadAllLines(m_File & ".2.csv"))
    End Sub

    <Fact>
    Public Sub ACommunicationErrorIsListedAndCountedAgainstTheRetries()
        Dim win = Open(True)
        CType(Find(win, "NumericUpDown1"), NumericUpDown).Value = 1
        Dim record = Button(win, "Record")
        record.PerformClick()
        Assert.True(WaitFor(Function() win.Records.GetLatestDataIndex() >= 0, 15000))
        Frame.Device.Answering = False
        Assert.True(WaitFor(Function() Not record.Checked, 15000))
        Assert.Equal(2, win.ErrorMessages.Count)
        Assert.All(win.ErrorMessages.Cast(Of String)(), Sub(m) Assert.EndsWith("ErrorAsyncEvent", m))
    End Sub
End Class
