Option Explicit On
Imports System.Drawing
Imports IKS.DTM.PrivateFunctions


Namespace PrFunc_HART45Optiswirl4200
<CLSCompliant(False)> Public Class SimpleHelpFunctions

#Region "Public Member Functions"

    ''' <summary>
    ''' Function copies simply the value from one to the other parameter
    ''' 
    ''' function arguments(parameter1, parameter2), min 2 parameter
    ''' </summary>
    ''' <param name="a_args">function array argument</param>
    ''' <param name="a_env">function ApplicationConfiguration</param>
    ''' <remarks>
    ''' The method is used by DD.
    ''' 
    ''' The parameter2(target) will be write in the DD with the value of the target parameter1
    ''' </remarks>
    Public Shared Sub CopyParameterValue( _
        ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), _
        ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)

        ' Exactly two arguments are accepted: args(0) is the source and args(1) the target.
        If a_args.Length = 2 Then

            a_args(1).Value = a_args(0).Value

        Else
            Throw New Exception("Private Functions: CopyParameterValue, The argument lengts must be 2, but the length is: " + a_args.Length.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Function copies simply the value from one to the other parameter, multiple times
    ''' 
    ''' start value(parameter1, parameter2, ..., parameter n), min 2 parameter
    ''' </summary>
    ''' <param name="a_args">function array argument</param>
    ''' <param name="a_env">function ApplicationConfiguration</param>
    ''' <remarks>
    ''' The method is used by DD.
    ''' 
    ''' The even parameter(target) will be write in the DD with the value of the target parameter before.
    ''' </remarks>
    Public Shared Sub CopyParameterValueMulti( _
        ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), _
        ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        ' Arguments form (source, target) pairs. With 4 arguments, args(1) gets args(0) and
        ' args(3) gets args(2). An empty array passes the check and copies nothing.
        If a_args.Length Mod 2 = 0 Then
            ' Pairs are copied in order, so a target reused as a later source passes its new value
            ' on.
            For i As Integer = 0 To a_args.Length - 1 Step 2
                a_args(i + 1).Value = a_args(i).Value
            Next

        Else
            Throw New Exception("Private Functions: CopyParameterValueMulti, The argument lengts must be a multiple of 2, but the length is: " + a_args.Length.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Checks if the bit on a specific position is set
    ''' </summary>
    ''' <param name="arg">function array argument - value which will be check</param>
    ''' <param name="bitpos">bit position for the check value</param>
    ''' <returns>true if the bit is set, otherwise false or if bitpos is to high or low</returns>
    Public Shared Function Is_Bit_Set(ByVal arg As Integer, ByVal bitpos As Integer) As Boolean

        ' Positions are 1-based: 1 is the lowest bit and 32 the sign bit. With arg = 5 (binary
        ' 101), positions 1 and 3 are set and 2 is not.
        If bitpos > 32 Or bitpos < 1 Then
            'Bit Position out-of-range
            Return False
        End If

        ' At position 32 the mask is Integer.MinValue. Both sides of the comparison use the same
        ' mask, so the test still holds.
        If (arg And (1 << (bitpos - 1))) = (1 << (bitpos - 1)) Then
            'bit is one
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Function compares every parameter value in the args array
    ''' to get the array index which the specified parameter value matches
    ''' </summary>
    ''' <param name="a_args"> function arguments (variable, contstant) </param>
    ''' <returns>index of the specific array argument (below 0 on error)</returns>
    ''' <remarks>
    ''' The method is used by DD.
    ''' 
    ''' Example DD:
    ''' return ArgIndex(PARAM(PARAM_VALUE1), "found Value e.g. 23")
    ''' </remarks>
    Public Shared Function ArgIndex( _
        ByVal a_args As IKS.DTM.PrivateFunctions.IFunctionArgument(), _
        ByVal ParamValue As String) As Integer

        ' The first match wins, so duplicate values give the lowest index. The comparison is on
        ' strings, so "23" does not match "23.0". No match returns -2, and callers test for below
        ' 0.
        For i As Integer = 0 To a_args.Length - 1
            If a_args(i).Value = ParamValue Then
                Return i
            End If
        Next

        ' e.g. ArgIndex(SENSOR1_FLUID_CLASS, "3")
        ' there is no match (currently no reaction for that value)
        Return -2
    End Function

    ''' <summary>
    ''' Draws a button frame around a specific image
    ''' </summary>
    ''' <param name="a_image">Input Image, which would like to draw the frame</param>
    ''' <returns>Returns the new image</returns>
    Public Shared Function drawButtonFrame(ByVal a_image As System.Drawing.Image) As System.Drawing.Image
        Dim myPen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(182, 178, 170))
        ' The frame is drawn into the passed image itself, so the caller's image is changed and
        ' the same instance is returned. GDI+ cannot create Graphics on indexed-pixel images.
        Dim form As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(a_image)

        ' Since "0 - rightDiff" adds 3, a 100x40 image gets x = 6 (left) and 93 (right), and y = 4
        ' (top) and 24 (bottom).
        Dim rightDiff As Integer = -3
        Dim rightDiffComp As Integer = -4
        Dim leftDiff As Integer = 3
        Dim topDiff As Integer = 0
        Dim lowerDiff As Integer = -14

        Dim xOffset As Integer = 0
        Dim yOffset As Integer = 1

        'Vertical
        Dim rVrt1 As New Point(a_image.Width + rightDiff + rightDiffComp + xOffset, 0 - rightDiff + topDiff + yOffset)
        Dim rVrt2 As New Point(a_image.Width + rightDiff + rightDiffComp + xOffset, a_image.Height + rightDiff + lowerDiff + yOffset)
        Dim lVrt1 As New Point(0 - rightDiff + leftDiff + xOffset, 0 - rightDiff + topDiff + yOffset)
        Dim lVrt2 As New Point(0 - rightDiff + leftDiff + xOffset, a_image.Height + rightDiff + lowerDiff + yOffset)

        'Horizontal
        Dim topHrz1 As New Point(0 - rightDiff + leftDiff + xOffset, 0 - rightDiff + topDiff + yOffset)
        Dim topHrz2 As New Point(a_image.Width + rightDiff + rightDiffComp + xOffset, 0 - rightDiff + topDiff + yOffset)
        Dim lowerHrz1 As New Point(0 - rightDiff + leftDiff + xOffset, a_image.Height + rightDiff + lowerDiff + yOffset)
        Dim lowerHrz2 As New Point(a_image.Width + rightDiff + rightDiffComp + xOffset, a_image.Height + rightDiff + lowerDiff + yOffset)

        'Draw Vertical lines
        form.DrawLine(myPen, rVrt1, rVrt2)
        form.DrawLine(myPen, lVrt1, lVrt2)

        'Draw Horizontal lines
        form.DrawLine(myPen, topHrz1, topHrz2)
        form.DrawLine(myPen, lowerHrz1, lowerHrz2)

        form.Dispose()
        myPen.Dispose()

        Return a_image
    End Function


#End Region

End Class
End Namespace
