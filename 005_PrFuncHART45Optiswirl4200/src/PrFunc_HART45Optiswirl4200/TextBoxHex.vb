' A TextBox that keeps only text parsing as a hexadecimal Int32, optionally led by 0x or 0X.
' TextChanged test-parses each edit and restores lastText on failure. SetIntValue writes the
' prefixed form, and GetIntValue strips the prefix and parses it back.
Imports System.Windows.Forms
Imports System.Globalization

Namespace PrFunc_HART45Optiswirl4200
Public Class TextBoxHex
    Inherits TextBox

    Private lastText As String
    Public Sub New()

        Me.Text = "0"
        Me.Text = Me.Text.Replace(".", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        Me.Text = Me.Text.Replace(",", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        lastText = Me.Text
    End Sub


    Public Sub SetIntValue(ByVal value As Int32)
        ' For example, 255 gives "0xFF". Negative values come out in two's complement: -1 gives
        ' "0xFFFFFFFF", which HexNumber parsing turns back into -1.
        Me.Text = String.Format("0x{0:X}", value)
    End Sub

    Public Function GetIntValue() As Int32

        Dim ErgI As Int32 = 0

        Try
            ' Empty or invalid text, including a bare "0x", throws here, and ErgI stays 0.
            ErgI = Int32.Parse(Me.Text.Replace("0x", "").Replace("0X", ""), NumberStyles.HexNumber)
        Catch ex As Exception
        End Try
        Return ErgI
    End Function

    Private Sub HexTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        If Me.Text = "" Then
            lastText = Me.Text
            Return
        End If
        Dim selS As Integer = Me.SelectionStart
        Dim selL As Integer = Me.SelectionLength

        Try
            ' A bare prefix skips parsing so digits can still be typed after it. More than eight
            ' hex digits overflow Int32 and roll back.
            If Me.Text.StartsWith("0x") Or Me.Text.StartsWith("0X") Then
                If Me.Text.Replace("0x", "").Replace("0X", "").Length > 0 Then
                    ' The result is discarded; only whether Parse throws matters.
                    Int32.Parse(Me.Text.Replace("0x", "").Replace("0X", ""), NumberStyles.HexNumber)
                End If
            Else
                If Me.Text.Length > 0 Then
                    Int32.Parse(Me.Text, NumberStyles.HexNumber)
                End If
            End If
            lastText = Me.Text
        Catch ex As Exception
            Me.Text = lastText
            Try
                Me.SelectionStart = selS - 1
                Me.SelectionLength = selL
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

End Class
End Namespace
