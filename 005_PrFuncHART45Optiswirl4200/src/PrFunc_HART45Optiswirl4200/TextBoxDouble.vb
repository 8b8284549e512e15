' A TextBox that keeps only text that Double.TryParse accepts in the current culture. On each
' TextChanged, dots and commas become the culture's decimal separator. The text is then either
' stored in lastText or replaced by it. lastText therefore holds the last accepted text.
' getDoubleValue parses the text back and gives 0 for empty or unparsable text.
Option Explicit On

Imports System.Windows.Forms
Imports System.Globalization

Namespace PrFunc_HART45Optiswirl4200
Public Class TextBoxDouble
    Inherits TextBox

    Private lastText As String
    Public Sub New()
        Me.Text = "0.0"
        Me.Text = Me.Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Me.Text = Me.Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Me.Text
    End Sub

    Public Sub New(ByVal value As Double)
        Me.Text = value.ToString()
        Me.Text = Me.Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Me.Text = Me.Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Me.Text
    End Sub

    Public Sub setDoubleValue(ByVal value As Double)
        Me.Text = value.ToString()
    End Sub

    Public Function getDoubleValue() As Double
        If Me.Text = "" Then
            Return 0
        End If
        Dim ocheck As Double = 0
        If Double.TryParse(Me.Text, ocheck) Then
            Return ocheck
        Else
            Return 0
        End If
    End Function

    Private Sub TestChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        If Me.Text = "" Then
            lastText = Me.Text
            Return
        End If
        Dim selS As Integer = Me.SelectionStart
        Dim selL As Integer = Me.SelectionLength
        ' Both characters map to the culture separator, so under a comma culture typing 1.5
        ' becomes 1,5.
        Me.Text = Me.Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Me.Text = Me.Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Try
            ' Rewriting Text moves the caret, so the saved selection is put back, and any
            ' exception from that is ignored.
            Me.SelectionStart = selS
            Me.SelectionLength = selL
        Catch ex As Exception
        End Try
        Dim ocheck As Double = 0
        ' A lone negative sign is accepted so a negative number can be started, as in "-" then
        ' "-2".
        If Double.TryParse(Me.Text, ocheck) OrElse Me.Text = CultureInfo.CurrentCulture.NumberFormat.NegativeSign Then
            lastText = Me.Text
        Else
            Me.Text = lastText
            Try
                ' The caret steps one place left, before the rejected keystroke. At position 0
                ' this gives -1, which throws and is ignored.
                Me.SelectionStart = selS - 1
                Me.SelectionLength = selL
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
End Namespace
