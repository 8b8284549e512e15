Public Class ComboBoxItem
    Public arg As Object
    Public text As String
    Public value As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The parameter order is arg, value, text, which differs from the field order.
    ''' </summary>
    Public Sub SetItem(ByVal arg As Object, ByVal value As Integer, ByVal text As String)
        Me.arg = arg
        Me.text = text
        Me.value = value
    End Sub

    ''' <summary>
    ''' ComboBox shows ToString, so text is the visible label. Value and arg travel with it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return text
    End Function
End Class
