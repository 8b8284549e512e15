' A TextBox that keeps only text parsing as a signed 32-bit integer, checking each edit against
' lastText and reverting rejected ones. getIntegerValue gives 0 for empty text, "-" or anything
' unparsable.
Option Explicit On

Imports System.Windows.Forms

Namespace PrFunc_HART45Optiswirl4200
Public Class TextBoxInteger32
    Inherits TextBox

    Private lastText As String
    Public Sub New()
        Me.Text = "0"
        lastText = Me.Text
    End Sub

    Public Sub New(ByVal value As Integer)
        Me.Text = value.ToString()
        lastText = Me.Text
    End Sub

    Public Sub setIntegerValue(ByVal value As Integer)
        Me.Text = value.ToString()
    End Sub

    Public Function getIntegerValue() As Integer
        If Me.Text = "" Then
            Return 0
        End If
        Dim ocheck As Integer = 0
        If Integer.TryParse(Me.Text, ocheck) Then
            Return ocheck
        Else
            Return 0
        End If
    End Function

    Private Sub TestChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.TextChanged
        ' These two are kept so the user can clear the box or begin a negative number.
        If Me.Text = "" OrElse Me.Text = "-" Then
            lastText = Me.Text
            Return
        End If
        Dim selS As Integer = Me.SelectionStart
        Dim selL As Integer = Me.SelectionLength
        Dim ocheck As Integer = 0
        ' Apart from empty text or a lone minus sign, only text that parses as Int32 is kept. Anything else restores lastText.
        If Integer.TryParse(Me.Text, ocheck) Then
            lastText = Me.Text
        Else
            Me.Text = lastText
            Try
                ' Typing "a" after "12" yields "12a" with the caret at 3. The rollback restores
                ' "12" and puts the caret at 2, its end. Values past Int32, such as 2147483648,
                ' are rolled back the same way.
                Me.SelectionStart = selS - 1
                Me.SelectionLength = selL
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class

End Namespace
