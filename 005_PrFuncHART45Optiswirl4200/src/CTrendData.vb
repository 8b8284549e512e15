''' <summary>
''' Holds one stored sample for the trend views: configuration, measurement values, error data and
''' the time it was taken. The constructor sets all four once, and they can only be read afterwards.
''' Trend controls cast storage entries back to this type and plot a MeasurementValues field against
''' TimeStamp.
''' </summary>
<System.Serializable()> _
Public Class CTrendData

    Private m_ConfigData As CConfigData
    Private m_MeasurementValues As CMeasurementValues
	Private m_ErrorData As CErrorData
	''' <summary>
	''' Serves as the x-position of each point that a trend curve adds for this sample.
	''' </summary>
	Private m_TimeStamp As DateTime


    Public Sub New(ByVal a_ConfigData As CConfigData, ByVal a_MeasurementValues As CMeasurementValues, ByVal a_ErrorData As CErrorData, ByVal a_TimeStamp As DateTime)
        m_ConfigData = a_ConfigData
        m_MeasurementValues = a_MeasurementValues
		m_ErrorData = a_ErrorData
		m_TimeStamp = a_TimeStamp
    End Sub

    Public ReadOnly Property ConfigData() As CConfigData
        Get
            Return m_ConfigData
        End Get
    End Property

    Public ReadOnly Property MeasurementValues() As CMeasurementValues
        Get
            Return m_MeasurementValues
        End Get
    End Property

    Public ReadOnly Property ErrorData() As CErrorData
        Get
            Return m_ErrorData
        End Get
    End Property


    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return m_TimeStamp
        End Get
    End Property
End Class
