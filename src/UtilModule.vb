Imports System.Globalization
Module UtilModule
    Function FormatDateTime(ByVal dt As Date) As String
        'Returns an ODBC string for dates, this way there are no date problems
        'e.g. { ts '1976-05-31 10:00:00' }
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        ' Invariant culture keeps the "-" and ":" separators fixed whatever the regional settings.
        Return "{ ts '" + dt.ToString("yyyy-MM-dd HH:mm:ss", ci) + "' }"
    End Function
    Function FormatDate(ByVal dt As Date) As String
        'Returns an ODBC string for dates, this way there are no date problems
        'e.g. { d '1976-05-31' }
        Dim ci As CultureInfo = CultureInfo.InvariantCulture
        Return "{ d '" + dt.ToString("yyyy-MM-dd", ci) + "' }"
    End Function
    Public Function GetReserveReference(ByVal intYear As Integer, ByVal intMonth As Integer, ByVal strNumber As String) As String
        Dim strMonth, strResult As String
        strMonth = CType(intMonth, String)
        ' Months 1 to 9 get a leading zero.
        If Len(strMonth) = 1 Then strMonth = "0" & strMonth
        strResult = strNumber
        ' Pads to at least four digits, so "7" becomes "0007" and "" becomes "0000". Numbers of
        ' four or more digits are kept whole.
        Do Until Len(strResult) > 3
            strResult = "0" & strResult
        Loop
        strResult = strMonth & CType(intYear, String) & strResult
        Return strResult
    End Function
End Module
