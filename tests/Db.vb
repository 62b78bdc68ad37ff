''' <summary>
''' Direct access to the page's database for the tests: resets it to the sample data and runs
''' the statements that set up or read back a case.
''' </summary>
Public Module Db
    Public Function Connect() As OdbcConnection
        Return New POSMySQL.POSControl.CDBUtil().EstablishConnection()
    End Function

    ''' <summary>
    ''' Empties every table and loads src/Reserve.sample.sql again.
    ''' </summary>
    Public Sub Reset()
        Using cnn As OdbcConnection = Connect()
            Dim tables As New DataTable
            Call New OdbcDataAdapter("SHOW TABLES", cnn).Fill(tables)
            For Each row As DataRow In tables.Rows
                Call New OdbcCommand("TRUNCATE TABLE " & row(0), cnn).ExecuteNonQuery()
            Next
            Dim sample As String = IO.File.ReadAllText(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "Reserve.sample.sql"))
            For Each statement As String In sample.Split(New String() {";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim lines = statement.Split(CChar(vbLf)).Where(Function(l) Not l.StartsWith("--"))
                Dim sql As String = String.Join(vbLf, lines).Trim()
                If sql <> "" AndAlso Not sql.StartsWith("SET ") Then Call New OdbcCommand(sql, cnn).ExecuteNonQuery()
            Next
        End Using
    End Sub

    Public Sub Exec(ByVal ParamArray statements() As String)
        Using cnn As OdbcConnection = Connect()
            For Each sql As String In statements
                Call New OdbcCommand(sql, cnn).ExecuteNonQuery()
            Next
        End Using
    End Sub

    Public Function Scalar(ByVal sql As String) As String
        Using cnn As OdbcConnection = Connect()
            Return CStr(New OdbcCommand(sql, cnn).ExecuteScalar())
        End Using
    End Function

    Public Function Rows(ByVal sql As String) As DataTable
        Using cnn As OdbcConnection = Connect()
            Return New POSMySQL.POSControl.CDBUtil().List(sql, cnn)
        End Using
    End Function

    ''' <summary>
    ''' Runs work while each ReserveDetail insert noted "slow" waits two seconds, BEFORE or AFTER
    ''' (timing) its row is written, so that another terminal can book in between.
    ''' </summary>
    Public Sub WithSlowReserveInserts(ByVal timing As String, ByVal work As Action)
        Exec("CREATE TRIGGER SlowReserveDetail " & timing & " INSERT ON ReserveDetail FOR EACH ROW SET @slept = IF(NEW.ReserveNote = 'slow', SLEEP(2), 0)")
        Try
            work()
        Finally
            Exec("DROP TRIGGER SlowReserveDetail")
        End Try
    End Sub
End Module
