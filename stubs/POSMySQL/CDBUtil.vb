' Stand-in for the maker's POSMySQL library (not to be had): the connection helper that the page
' and clsReserveMySQL call, over System.Data.Odbc. The connection string is the appSettings value
' "ConnectionString" (Web.config for the page, the test assembly's .config for the tests).
Imports System.Configuration

Namespace POSControl
    Public Class CDBUtil
        ''' <summary>
        ''' Opens a new connection from the ConnectionString setting.
        ''' </summary>
        Public Function EstablishConnection() As OdbcConnection
            Dim objCnn As New OdbcConnection(ConfigurationManager.AppSettings("ConnectionString"))
            objCnn.Open()
            Return objCnn
        End Function

        Public Function List(ByVal strSQL As String, ByVal objCnn As OdbcConnection) As DataTable
            Return List(strSQL, objCnn, Nothing)
        End Function

        ''' <summary>
        ''' Runs the query inside objTrans (Nothing for none) and returns its rows.
        ''' </summary>
        Public Function List(ByVal strSQL As String, ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction) As DataTable
            Dim dataTbl As New DataTable
            Dim dataAdapter As New OdbcDataAdapter(New OdbcCommand(strSQL, objCnn, objTrans))
            dataAdapter.Fill(dataTbl)
            Return dataTbl
        End Function

        ''' <summary>
        ''' Runs a statement inside objTrans and returns the affected rows.
        ''' </summary>
        Public Function sqlExecute(ByVal strSQL As String, ByVal objCnn As OdbcConnection, ByVal objTrans As OdbcTransaction) As Integer
            Return New OdbcCommand(strSQL, objCnn, objTrans).ExecuteNonQuery()
        End Function
    End Class
End Namespace
