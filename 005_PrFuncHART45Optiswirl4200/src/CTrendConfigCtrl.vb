''' <summary>
''' A user control that gathers display settings for a trend chart: a show-all checkbox with a
''' numeric count of visible values, and checkboxes for the legend and for value marks. Read-only
''' properties expose the current settings. A change to any of the four inputs raises
''' ConfigDataChanged, so a listener can read the properties again. SetLanguage fills the group and
''' checkbox captions from translator entries.
''' </summary>
Public Class CTrendConfigCtrl

	Private Const NAME_NO_OF_VISIBLE_VALUES = "Trend.NoOfVisibleValues"
	Private Const NAME_SHOW_ALL = "Trend.ShowAll"
	Private Const NAME_SETTINGS = "Trend.Settings"
	Private Const NAME_LEGEND = "Trend.Legend"
	Private Const NAME_VALUE_MARKS = "Trend.ValueMarks"

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		MyInitialize()
	End Sub

    Private Sub MyInitialize()

    End Sub

    Public Sub SetLanguage(ByVal a_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator)
        gbx_AmountOfVisibleValues.Text = a_Translator.GetEntry(NAME_NO_OF_VISIBLE_VALUES)
		cbx_ShowAll.Text = a_Translator.GetEntry(NAME_SHOW_ALL)
		gbx_Settings.Text = a_Translator.GetEntry(NAME_SETTINGS)
		cbx_Legend.Text = a_Translator.GetEntry(NAME_LEGEND)
		cbx_ValueMarks.Text = a_Translator.GetEntry(NAME_VALUE_MARKS)
	End Sub

	''' <summary>
	''' Returns -1 when show-all is checked and ignores the numeric box. Otherwise it converts the
	''' box value with CInt, which rounds a fractional decimal to the nearest integer and sends
	''' halves to the even neighbour.
	''' </summary>
	Public ReadOnly Property NoOfVisibleValues() As Integer
		Get
			If cbx_ShowAll.Checked Then
				Return -1
			Else
				Return CInt(nud_NoOfVisibleValues.Value)
			End If
		End Get
	End Property

	Public ReadOnly Property LegendVisible() As Boolean
		Get
			Return cbx_Legend.Checked
		End Get
	End Property

	Public ReadOnly Property ValueMarksVisible() As Boolean
		Get
			Return cbx_ValueMarks.Checked
		End Get
	End Property

	Public Delegate Sub ConfigDataChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
	Public Event ConfigDataChanged As ConfigDataChangedEventHandler

	''' <summary>
	''' One handler serves all three checkboxes and never looks at sender, so listeners must read
	''' every property again rather than only the one that changed.
	''' </summary>
	Private Sub cbx_Legend_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbx_Legend.CheckedChanged, cbx_ValueMarks.CheckedChanged, cbx_ShowAll.CheckedChanged
		RaiseEvent ConfigDataChanged(Me, New EventArgs)
	End Sub

	Private Sub nud_NoOfVisibleValues_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nud_NoOfVisibleValues.ValueChanged
		RaiseEvent ConfigDataChanged(Me, New EventArgs)
	End Sub
End Class
