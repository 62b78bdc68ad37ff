' Stand-in for the maker's POSMySQL library (not to be had): the clock helper that
' clsReserveMySQL splices into its INSERT statements.
Imports System.Globalization

Namespace GlobalFunctions
    Public Class MyDateTime
        ''' <summary>
        ''' The current date and time as an ODBC timestamp literal, e.g. { ts '2026-12-16 10:00:00' }.
        ''' </summary>
        Public Function CurrentDateTime() As String
            Return "{ ts '" & Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "' }"
        End Function
    End Class
End Namespace
