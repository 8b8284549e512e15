' Checks that argument 0 holds a date in the RFC 1123 text form with a year from 1900 to 2155. It
' sets or clears the ERROR_RANGE flag and the error text on that argument, and returns the result.
Option Explicit On
Option Strict On

Imports IKS.DTM.PrivateFunctions
Imports System.Globalization

Namespace HART7
Public Class Validation

    Private Const NAME_INVALID_DATE_VALUE As String = "HARTLib.InvalidDateValue"

#Region "Generic validation"

    ''' <summary>
    ''' Any parse failure, including an empty or missing value, sets ERROR_RANGE and returns False.
    ''' </summary>
    Public Shared Function CheckHARTDateRange(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean

        Try
            Dim tmpDateFromStringDevice As Date
            ' bij formatfout --> exc opvangen en als error teruggeven
            tmpDateFromStringDevice = Date.ParseExact(Convert.ToString(a_args(0).Value), DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture)
            ' bij niet in range --> error teruggeven
            If tmpDateFromStringDevice.Year < 1900 Or tmpDateFromStringDevice.Year > 2155 Then
                a_args(0).ParameterFlags = a_args(0).ParameterFlags Or TParameterFlags.ERROR_RANGE
                a_args(0).ErrorMessage = CGlobals.GetTranslator(a_env).GetEntry(NAME_INVALID_DATE_VALUE)
                Return False
            Else
                ' And Not removes only the ERROR_RANGE bit and keeps every other flag; the CType
                ' is needed under Option Strict.
                a_args(0).ParameterFlags = CType(a_args(0).ParameterFlags And Not TParameterFlags.ERROR_RANGE, TParameterFlags)
                a_args(0).ErrorMessage = String.Empty
                Return True
            End If
        Catch ex As Exception
            a_args(0).ParameterFlags = a_args(0).ParameterFlags Or TParameterFlags.ERROR_RANGE
            Return False
        End Try
    End Function

#End Region
End Class
End Namespace
