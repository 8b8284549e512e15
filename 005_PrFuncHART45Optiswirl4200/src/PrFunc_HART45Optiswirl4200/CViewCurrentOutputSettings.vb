' Shows a device's current-output settings as a chart, filled from the function's argument list,
' with a headline and two parameter editors for the range limits. The constructor runs the
' designer setup, then MyInitialize. MyInitialize loads the dictionary, applies the language, sets
' the headline, builds the range editors, centers the chart panel and pushes argument values into
' the chart. SetCurrentOutputSettings runs again whenever the language changes or the base class
' finishes pushing data to external controls, so the chart follows the latest argument values.
' Resizing re-centers the panel horizontally.
Imports System.Windows.Forms


Namespace PrFunc_HART45Optiswirl4200

  Partial Public Class CViewCurrentOutputSettings
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUI

    ''' <summary>
    ''' Indexes into FunctionArguments; the order of arguments supplied to this function must match
    ''' these positions.
    ''' </summary>
    Private Const PARAM_FUNCTION_CURRENT_OUTPUT As Int32 = 0
    Private Const PARAM_RANGE_MIN As Int32 = 1
    Private Const PARAM_RANGE_MAX As Int32 = 2
    Private Const PARAM_SCALE_MIN As Int32 = 3
    Private Const PARAM_SCALE_MAX As Int32 = 4
    Private Const PARAM_CURRENT_MIN As Int32 = 5
    Private Const PARAM_CURRENT_MAX As Int32 = 6
    Private Const PARAM_LOWER_EXT_RANGE As Int32 = 7
    Private Const PARAM_UPPER_EXT_RANGE As Int32 = 8
    Private Const PARAM_TEXT_HEADLINE As Int32 = 9
    Private Const PARAM_ERROR_FUNCTION As Int32 = 10
    Private Const PARAM_LOW_ERROR_CURRENT As Int32 = 11
    Private Const PARAM_HIGH_ERROR_CURRENT As Int32 = 12
    Private Const DISTANCE As Integer = 0
    Private Const LEVEL As Integer = 1

    Private Enum TableItem
      Unit = 0
      FromBase = 1
      ToBase = 2
    End Enum

    Private m_DeviceVariableSelection As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeCurrentOutput As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_ErrorDelay As IKS.DTM.GUI.ParameterControl.ParameterControl


    ''' <summary>
    ''' Only the two level editors are created in CreateControls; the distance fields stay Nothing.
    ''' </summary>
    Private m_RangeMinDistance As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeMaxDistance As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeMinLevel As IKS.DTM.GUI.ParameterControl.ParameterControl
    Private m_RangeMaxLevel As IKS.DTM.GUI.ParameterControl.ParameterControl

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, _
                   ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
      MyBase.New(a_args, a_env)

      ' This call is required by the Iks.Dtm.Designer.
      InitializeComponent()
      ' Must follow InitializeComponent because it uses designer-created controls such as
      ' lbl_Headline, pnl_CurrentOutput and CCurrentOutputSettings1.
      MyInitialize()
      ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub MyInitialize()
      lbl_Headline.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
      Me.Translator.AddDictionaryFile("PrFunc_Optiswirl4200")
      Me.SetLanguage(AppEnvironment.Language)
      lbl_Headline.Text = Me.FunctionArguments(PARAM_TEXT_HEADLINE).Value
      CreateControls()
      CenterChartControl()
      SetCurrentOutputSettings()
      Me.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACKGROUND
    End Sub

    ''' <summary>
    ''' Builds a caption and message from the failing method's declaring type and name plus the
    ''' exception's source and message, then shows them through the host environment with an OK
    ''' button.
    ''' </summary>
    Friend Sub ReportException(ByVal a_Ex As Exception, ByVal a_MethodBase As System.Reflection.MethodBase, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
      Dim l_Caption As String = "Exception occured in " + a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name
      Dim l_strMessage As String = "Exception occured in " + vbCrLf + "Function: " + _
      a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name + _
      "Exception Source: " + a_Ex.Source + vbCrLf + _
      "Exception Message: " + a_Ex.Message
      a_env.ShowMessage(l_strMessage, l_Caption, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' Each editor is bound to its argument only by ParameterId; the two sit side by side at y =
    ''' 350, 290 pixels apart, inside the chart panel.
    ''' </summary>
    Private Sub CreateControls()
      m_RangeMinLevel = New IKS.DTM.GUI.ParameterControl.ParameterControl
      m_RangeMinLevel.ParameterId = FunctionArguments(PARAM_RANGE_MIN).ID
      m_RangeMinLevel.Location = New System.Drawing.Point(15, 350)
      m_RangeMinLevel.Size = New System.Drawing.Size(260, 30)
      m_RangeMinLevel.LabelWidth = 120
      Me.pnl_CurrentOutput.Controls.Add(m_RangeMinLevel)

      m_RangeMaxLevel = New IKS.DTM.GUI.ParameterControl.ParameterControl
      m_RangeMaxLevel.ParameterId = FunctionArguments(PARAM_RANGE_MAX).ID
      m_RangeMaxLevel.Location = New System.Drawing.Point(305, 350)
      m_RangeMaxLevel.Size = New System.Drawing.Size(260, 30)
      m_RangeMaxLevel.LabelWidth = 120
      Me.pnl_CurrentOutput.Controls.Add(m_RangeMaxLevel)
    End Sub

    Private Sub SetCurrentOutputSettings()
      ' Selects the error current shown on the chart: 1 uses the low error current, 0 the high
      ' one, and 251 or 239 hide it. Any other code leaves the previous ErrorCurrent and
      ' visibility unchanged.
      Select Case FunctionArguments(PARAM_ERROR_FUNCTION).IntValue

        Case 1 '1 = Low
          Me.CCurrentOutputSettings1.ErrorCurrent = FunctionArguments(PARAM_LOW_ERROR_CURRENT).DoubleValue
          Me.CCurrentOutputSettings1.ErrorCurrentVisible = True

        Case 0 'High
          Me.CCurrentOutputSettings1.ErrorCurrent = FunctionArguments(PARAM_HIGH_ERROR_CURRENT).DoubleValue
          Me.CCurrentOutputSettings1.ErrorCurrentVisible = True

        Case 251, 239 '251 = None, 239 = Hold last good value
          Me.CCurrentOutputSettings1.ErrorCurrentVisible = False

      End Select

      Me.CCurrentOutputSettings1.RangeMin = FunctionArguments(PARAM_RANGE_MIN).DoubleValue
      Me.CCurrentOutputSettings1.RangeMax = FunctionArguments(PARAM_RANGE_MAX).DoubleValue
      Me.CCurrentOutputSettings1.CurrentMin = FunctionArguments(PARAM_CURRENT_MIN).DoubleValue
      Me.CCurrentOutputSettings1.CurrentMax = FunctionArguments(PARAM_CURRENT_MAX).DoubleValue
      Me.CCurrentOutputSettings1.ScaleMin = FunctionArguments(PARAM_SCALE_MIN).DoubleValue
      Me.CCurrentOutputSettings1.ScaleMax = FunctionArguments(PARAM_SCALE_MAX).DoubleValue
      ' The x-axis label takes its unit from the scale-minimum argument, e.g. unit "m3/h" gives
      ' "[m3/h]".
      Me.CCurrentOutputSettings1.TextXAxis = "[" & FunctionArguments(PARAM_SCALE_MIN).Unit & "]"
      Me.CCurrentOutputSettings1.TextXAxisAlignment = StringAlignment.Far
      Me.CCurrentOutputSettings1.TextYAxis = "[mA]"
      Me.CCurrentOutputSettings1.TextYAxisAlignment = StringAlignment.Far
      Me.CCurrentOutputSettings1.TextYAxisHorizontal = True
    End Sub

    Private Sub CenterChartControl()
      ' Example: view width 800 and panel width 600 give x = 400 - 300 = 100; a panel wider than
      ' the view gets a negative x. Only X changes; Y is kept.
      Dim l_new_x As Integer = CInt(Width / 2 - (Me.pnl_CurrentOutput.Width / 2))
      Me.pnl_CurrentOutput.Location = New System.Drawing.Point(l_new_x, Me.pnl_CurrentOutput.Location.Y)
    End Sub

#Region "public methods"
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
      MyBase.SetLanguage(a_strLanguage)
      ' Re-applied after the base translation so the chart is refreshed on each language switch.
      SetCurrentOutputSettings()
    End Sub
#End Region

    Private Sub CViewCurrentOutputSettings_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
      CenterChartControl()
    End Sub

    Private Sub CViewCurrentOutputSettings_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
      'NECTOR00007578 (Issue No.: NECTOR00012772) Function Current Output - error currents are not plausible
      SetCurrentOutputSettings()
      ' SetLanguage also runs SetCurrentOutputSettings, so the settings are applied twice here;
      ' the headline is then re-read from its argument.
      Me.SetLanguage(AppEnvironment.Language)
      lbl_Headline.Text = Me.FunctionArguments(PARAM_TEXT_HEADLINE).Value
    End Sub
  End Class
End Namespace
