' A TextBox that keeps its text a parseable double in the current culture. Each TextChanged event
' turns '.' and ',' into the culture's decimal separator. The new text is kept when it parses or
' is a lone negative sign; otherwise the control reverts to lastText, the last text that was
' accepted. getDoubleValue turns empty or unparseable text into 0, so IsDoubleValueValid is the
' way to tell a real zero from bad input.
Option Explicit On
Imports System.Globalization

Namespace PrFunc_HART45Optiswirl4200
Public Class TextBoxDouble
    Inherits System.Windows.Forms.TextBox

    Public Sub New()
        MyBase.New()

        ' "0.0" is a literal, so the next lines convert its dot to the culture separator, for
        ' example "0,0".
        Text = "0.0"
      

        Text = Text.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Text

    End Sub


    Public Sub New(ByVal value As Double)
        MyBase.New()

        Text = value.ToString
        Text = Text.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Text
    End Sub


    Public Sub setDoubleValue(ByVal value As Double)
        ' Assigning Text raises TextChanged, so the handler normalizes and validates this value
        ' too.
        Text = value.ToString

    End Sub

    Public Function IsDoubleValueValid() As Boolean
        If Text = "" Then
            Return False
        End If

        Dim dVal As Double = 0.0
        If Double.TryParse(Text, dVal) Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function getDoubleValue() As Double
        If Text = "" Then
            Return 0
        End If

        Dim dVal As Double = 0.0
        If Double.TryParse(Text, dVal) Then
            Return dVal
        Else
            Return 0
        End If
    End Function


    Dim lastText As String
    ''' <summary>
    ''' Each assignment to Text inside this handler raises it again. The nested call sees text that
    ''' is already normalized and accepts it.
    ''' </summary>
    Private Sub TestChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged

        If Text = "" Then
            ' Empty text is accepted so the user can clear the field. IsDoubleValueValid then
            ' reports False.
            lastText = Text
            Exit Sub
        End If

        Dim selStart As Integer = Me.SelectionStart
        Dim selLength As Integer = Me.SelectionLength
        Text = Text.Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Text = Text.Replace(",", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        ' Setting the selection can throw, and the exception is ignored.
        Try

            Me.SelectionStart = selStart
            Me.SelectionLength = selLength
        Catch ex As Exception

        End Try

        Dim dVal As Double = 0.0
        ' A lone negative sign is accepted so the user can start typing a negative number.
        If Double.TryParse(Text, dVal) OrElse Text = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NegativeSign Then
            lastText = Text
        Else
            Text = lastText
            Try
                ' This moves the caret back over the rejected character. Typing "1,5a" reverts to
                ' "1,5" with the caret after the 5. When selStart is 0, the value -1 throws and is
                ' ignored.
                Me.SelectionStart = selStart - 1
                Me.SelectionLength = selLength
            Catch ex As Exception

            End Try
        End If
    End Sub


End Class
End Namespace
