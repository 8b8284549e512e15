Public Class CommunicationControl
    Private m_MainWindow As CProcessValueContainerMainWindow.CTrendMainWindow
    Public Sub New(ByVal myMainWindow As CProcessValueContainerMainWindow.CTrendMainWindow)
        ' Must be set before InitializeComponent: the designer sets NumericUpDown1 to 5, which
        ' raises ValueChanged and calls m_MainWindow.
        m_MainWindow = myMainWindow
        InitializeComponent()
    End Sub


    Public ReadOnly Property ControlName() As String
        Get
            Return "Communication Control"
        End Get
    End Property
    ''' <summary>
    ''' Set the intervall time minutes part of the numericupdwn.
    ''' This function is used to restore the values from the backupfile.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setNumericUpDownIntervalTimeMinutes(ByVal value As Integer)

        ' Values outside 0..1440 make NumericUpDown throw. A changed value raises ValueChanged, so
        ' restoring also forwards the interval and applies the zero-interval rule.
        NumericUpDownIntervalTimeInMinutes.Value = CDec(value)
    End Sub
    ''' <summary>
    ''' Set the intervall time seconds part of the numericupdwn.
    ''' This function is used to restore the values from the backupfile.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setNumericUpDownIntervalTimeSeconds(ByVal value As Integer)
        ' Values outside 0..59 throw; the zero-interval rule can adjust minutes between the two
        ' restore calls.
        NumericUpDownIntervalTimeInSeconds.Value = CDec(value)
    End Sub
    ''' <summary>
    ''' Set the checkbox value of fast data aquire.
    ''' This function is used to restore the values from the backupfile.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setCheckBoxFastDataAquire(ByVal value As Boolean)
        CheckBoxFastDataAquire.Checked = value
    End Sub

    ''' <summary>
    ''' Sets the communication intervall time
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NumericUpDownIntervalTimeInMinutes_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownIntervalTimeInMinutes.ValueChanged
        ' A zero interval is not kept: the seconds jump to 59, which runs the seconds handler and
        ' sends 59000 before this handler sends it again.
        If NumericUpDownIntervalTimeInMinutes.Value = 0 AndAlso NumericUpDownIntervalTimeInSeconds.Value = 0 Then
            NumericUpDownIntervalTimeInSeconds.Value = 59
        End If
        ' While fast acquire is checked, 1 is sent whatever the boxes hold.
        If CheckBoxFastDataAquire.Checked Then
            m_MainWindow.SetRecordingTimerInterval(1)
        Else
            ' Interval in milliseconds, e.g. 2 min 30 s gives 2*60000 + 30*1000 = 150000; the
            ' largest is 1440 min 59 s = 86459000.
            m_MainWindow.SetRecordingTimerInterval(CDbl(NumericUpDownIntervalTimeInMinutes.Value * 60000 + NumericUpDownIntervalTimeInSeconds.Value * 1000))
        End If
    End Sub
    ''' <summary>
    ''' Sets the communication intervall time
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NumericUpDownIntervalTimeInSeconds_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownIntervalTimeInSeconds.ValueChanged
        ' Seconds reaching 0 with 0 minutes bump the minutes to 1, so 60000 is sent, once from the
        ' minutes handler and once here.
        If NumericUpDownIntervalTimeInSeconds.Value = 0 AndAlso NumericUpDownIntervalTimeInMinutes.Value = 0 Then
            NumericUpDownIntervalTimeInMinutes.Value = 1
        End If
        If CheckBoxFastDataAquire.Checked Then
            m_MainWindow.SetRecordingTimerInterval(1)
        Else
            m_MainWindow.SetRecordingTimerInterval(CDbl(NumericUpDownIntervalTimeInMinutes.Value * 60000 + NumericUpDownIntervalTimeInSeconds.Value * 1000))
        End If
    End Sub
    ''' <summary>
    ''' Aquires data as fast as possible
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBoxFastDataAquire_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxFastDataAquire.CheckedChanged
        If CheckBoxFastDataAquire.Checked Then
            m_MainWindow.SetRecordingTimerInterval(1)
            ' The boxes are only disabled; the setters can still change them, and their handlers
            ' still send 1.
            NumericUpDownIntervalTimeInMinutes.Enabled = False
            NumericUpDownIntervalTimeInSeconds.Enabled = False
        Else
            m_MainWindow.SetRecordingTimerInterval(CDbl(NumericUpDownIntervalTimeInMinutes.Value * 60000 + NumericUpDownIntervalTimeInSeconds.Value * 1000))
            NumericUpDownIntervalTimeInMinutes.Enabled = True
            NumericUpDownIntervalTimeInSeconds.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Sets a limit for the communication retries
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' -1 stands for unlimited retries, so the checkbox overrides any count from 0 to 150.
        If CheckBoxInfiniteRetries.Checked Then
            m_MainWindow.SetMaxCommunicationRetries(-1)
        Else
            m_MainWindow.SetMaxCommunicationRetries(CInt(NumericUpDown1.Value))
        End If
    End Sub
    ''' <summary>
    ''' Sets a infinite communication retries
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckBoxInfiniteRetries_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxInfiniteRetries.CheckedChanged
        If CheckBoxInfiniteRetries.Checked Then
            m_MainWindow.SetMaxCommunicationRetries(-1)
        Else
            m_MainWindow.SetMaxCommunicationRetries(CInt(NumericUpDown1.Value))
        End If
    End Sub

End Class
