Imports System.ComponentModel

''' <summary>
''' The type converter named by the enum members of CConfigData: converts those enums to and from
''' their member names.
''' </summary>
Public Class CEnumTypeConverter
    Inherits EnumConverter

    Public Sub New(ByVal a_type As Type)
        MyBase.New(a_type)
    End Sub
End Class
