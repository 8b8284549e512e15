Imports System.Windows.Forms
Imports System
Imports System.Text

Namespace PrFunc_HART45Optiswirl4200

'''----------------------------------------------------------------------------------
'''<summary>
'''Functions to handle Electronic Revision Numbers in HART
'''</summary>
Public Class ElectronicRevision

  '''------------------------------------------------------------------------------
  '''<summary>
  '''   All indexes are based on 1
  '''</summary>
  Private Const MINIMUM_MAJOR_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 1
  Private Const MINIMUM_MINOR_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 2
  Private Const MINIMUM_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 3
  Private Const MAXIMUM_MAJOR_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 4
  Private Const MAXIMUM_MINOR_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 5
  Private Const MAXIMUM_ELECTRONIC_REVISION_NUMBER_INDEX As Integer = 6

#Region "private methods"
  '''------------------------------------------------------------------------------
  '''<summary>
  '''   Helper function to cut string
  '''</summary>
  Private Shared Function CutString(ByVal str As String, ByVal s As String) As String
    ' Returns the text before the first occurrence of s, or str unchanged when s is absent.
    ' Example: "1.2.3  x" cut at "  " gives "1.2.3".
    Dim i As Integer = str.IndexOf(s)

    If i <> -1 Then
      Return Left(str, i)
    End If

    Return str
  End Function

  '''------------------------------------------------------------------------------
  '''<summary>
  '''   Helper function to remove characters
  '''</summary>
  Private Shared Function RemoveCharacter(ByVal str As String, _
                                         ByVal allowedCharacters As String) As String
    ' Keeps the characters found in allowedCharacters, in their original order, comparing
    ' case-sensitively. An empty str gives "".
    Dim sb As New System.Text.StringBuilder()

    For i As Integer = 0 To str.Length - 1
      If InStr(allowedCharacters, str.Substring(i, 1), Microsoft.VisualBasic.CompareMethod.Binary) <> 0 Then
        sb.Append(str.Substring(i, 1))
      End If
    Next i

    Return sb.ToString()
  End Function
#End Region


  '''------------------------------------------------------------------------------
  '''<summary>
  '''   Checks if the electronic revision number read from the device is within
  '''   the minimum and maximum values configured during initialization.
  '''</summary>
  '''<returns>
  '''  True - the electronic revision number read from the device is within
  '''         the minimum and maximum values configured during initialization.
  '''  False - the electronic revision number read from the device is outside the
  '''          expected range.    </returns>
  Public Shared Function IsElectronicRevisionValid(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment) As Boolean

    Dim hartRevision As String
    ' Position of the argument that records whether a revision warning was already shown: 7 when
    ' maximum bounds are passed, 4 when they are not.
    Dim firmwareRevisionIndex As Integer = 7

    Try
      ' Cut string at first "  " and then at "\n" to delete the HART Date
      Dim CR As String = System.Environment.NewLine
      ' get firmware revision from index 0 function args
      Dim firmwareRev As String = a_args(0).Value
      ' Argument 0 is the revision text read from the device, and arguments 1 to 3 are the minimum
      ' bounds.
      Dim iDevHartElRevision As Integer = a_args(MINIMUM_MAJOR_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue
      Dim iDevHartSwRevision As Integer = a_args(MINIMUM_MINOR_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue
      Dim iDevHardwareRev As Integer = a_args(MINIMUM_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue

      ' Max ElRev: 999.99999.9999999
      Dim iDevHartElRevisionMax As Integer = 999999
      Dim iDevHartSwRevisionMax As Integer = 999999
      Dim iDevHardwareRevMax As Integer = 9999999

      ' Seven or more arguments means the maximum bounds at positions 4 to 6 are present.
      If a_args.Length >= 7 Then
        ' Get max. elrev
        iDevHartElRevisionMax = a_args(MAXIMUM_MAJOR_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue
        iDevHartSwRevisionMax = a_args(MAXIMUM_MINOR_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue
        iDevHardwareRevMax = a_args(MAXIMUM_ELECTRONIC_REVISION_NUMBER_INDEX).IntValue
      Else
        ' earlier Version: Firmware Rev. index: 4
        firmwareRevisionIndex = 4
      End If

      'get Electronic Revision from the string
      hartRevision = firmwareRev
      hartRevision = CutString(hartRevision, "  ")
      ' In Visual Basic "\n" is the two characters backslash and n, not a line break. Line
      ' breaks are cut on the next lines.
      hartRevision = CutString(hartRevision, "\n")
      hartRevision = CutString(hartRevision, CR)
      hartRevision = CutString(hartRevision, vbLf)
      '    The following section controls for non-numeral characters 
      '    that can legally appear in the revision string, and any
      '    spacing characters that may appear in revision string.
      '    Removes these characters leaving only numerals and periods.
      hartRevision = RemoveCharacter(hartRevision, "0123456789.")

      ' Take the Revision ID fields: Software / Hardware / Firmware
      Dim arrHartVerParts() As String = hartRevision.Split("."c)
      Dim bGreaterThanMin As Boolean = False
      Dim bLessThanMax As Boolean = False

      If arrHartVerParts.Length >= 3 Then
        ' read values from the device
        Dim iHartElecIDRev As Integer
        Dim iHartSwIDRev As Integer
        Dim iHardwareRev As Integer
        Try
          iHartElecIDRev = CType(arrHartVerParts(0), Integer)
          iHartSwIDRev = CType(arrHartVerParts(1), Integer)
          iHardwareRev = CType(arrHartVerParts(2), Integer)
        Catch ex As Exception
          ' An empty or too-large part, for example from "1..3", fails the conversion and returns
          ' False without a message.
          Return (False)
        End Try

        ' check if actual revision is higher or equal than minimum revision
        If iHartElecIDRev > iDevHartElRevision Then
          bGreaterThanMin = True
        ElseIf iHartElecIDRev >= iDevHartElRevision And iHartSwIDRev > iDevHartSwRevision Then
          bGreaterThanMin = True
        ElseIf iHartElecIDRev >= iDevHartElRevision And iHartSwIDRev >= iDevHartSwRevision And iHardwareRev >= iDevHardwareRev Then
          bGreaterThanMin = True
        End If

        ' check if actual revision is lower or equal than the maximum revision
        If iHartElecIDRev < iDevHartElRevisionMax Then
          bLessThanMax = True
        ElseIf iHartElecIDRev <= iDevHartElRevisionMax And iHartSwIDRev < iDevHartSwRevisionMax Then
          bLessThanMax = True
        ElseIf iHartElecIDRev <= iDevHartElRevisionMax And iHartSwIDRev <= iDevHartSwRevisionMax And iHardwareRev <= iDevHardwareRevMax Then
          bLessThanMax = True
        End If

        ' min valid, no max configured
        If bGreaterThanMin = True And a_args.Length < 7 Then
          Return True
        End If

        ' both min and max valid
        If bGreaterThanMin = True And bLessThanMax = True And a_args.Length >= 7 Then
          Return True
        End If

        ' older device
        If bGreaterThanMin = False And a_args.Length < 7 Then
          ' The warning is shown only while the flag argument is 0. Setting it to 1 keeps it from
          ' being shown again for the same argument set.
          If (a_args(firmwareRevisionIndex).IntValue = 0) Then
            Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            translator.AddDictionaryFile("DTMDataModel")
            translator.RunTranslation(a_env.Language)

            a_args(firmwareRevisionIndex).IntValue = 1
            a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
          End If

          Return True
        End If

        ' max error in device < dtm rev
        If bGreaterThanMin = True And bLessThanMax = False And a_args.Length >= 7 Then
          If (a_args(firmwareRevisionIndex).IntValue = 0) Then
            Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            translator.AddDictionaryFile("DTMDataModel")
            translator.RunTranslation(a_env.Language)

            a_args(firmwareRevisionIndex).IntValue = 1
            a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_NEWER"), translator.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
          End If

          Return True
        End If

        ' min error in device > dtm rev
        If bGreaterThanMin = False And bLessThanMax = True And a_args.Length >= 7 Then
          If (a_args(firmwareRevisionIndex).IntValue = 0) Then
            Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            translator.AddDictionaryFile("DTMDataModel")
            translator.RunTranslation(a_env.Language)

            a_args(firmwareRevisionIndex).IntValue = 1
            a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_EARLIER"), translator.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
          End If

          Return False
        End If

        ' both min and max invalid
        If bGreaterThanMin = False And bLessThanMax = False And a_args.Length >= 7 Then
          If (a_args(firmwareRevisionIndex).IntValue = 0) Then
            Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
            translator.AddDictionaryFile("PrFunc_Optiswirl4200")
            translator.AddDictionaryFile("DTMDataModel")
            translator.RunTranslation(a_env.Language)
            a_args(firmwareRevisionIndex).IntValue = 1

            a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION_USE_NEWER"), translator.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
          End If

          Return True
        End If


      Else
        Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
        translator.AddDictionaryFile("PrFunc_Optiswirl4200")
        translator.AddDictionaryFile("DTMDataModel")
        translator.RunTranslation(a_env.Language)
        a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION"), translator.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
        Return False
      End If
    Catch ex As Exception
      Dim translator As New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env)
      translator.AddDictionaryFile("PrFunc_Optiswirl4200")
      translator.AddDictionaryFile("DTMDataModel")
      translator.RunTranslation(a_env.Language)
      a_env.ShowMessage(translator.GetEntry("ELECTRONIC_REVISION_INVALID_DEVICE_REVISION"), translator.GetEntry("ELECTRONIC_REVISION_INVALID_VERSION"), MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
      Return False
    End Try
    Return False
  End Function
End Class
End Namespace
