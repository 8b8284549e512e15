Module Globals

    Friend Const DATA_MODEL_DICTIONARY_FILE_NAME As String = "DTMDataModel"
    Public Const PRIVATE_DICTIONARY_FILE_NAME As String = "PrFunc_Optiswirl4200"

    Public Function PrepareStringForParsing(ByVal a_String As String) As String
        Dim retString As String = a_String
        Dim nf As System.Globalization.NumberFormatInfo
        nf = System.Globalization.CultureInfo.CurrentCulture.NumberFormat

        ' Both ',' and '.' become the current culture's decimal separator, so "1.5" turns into
        ' "1,5" under a comma culture. Group separators are not kept, so "1,234.5" ends with
        ' two decimal separators. A Nothing argument throws.
        retString = retString.Replace(",", nf.NumberDecimalSeparator)
        retString = retString.Replace(".", nf.NumberDecimalSeparator)
        Return retString
    End Function

End Module
