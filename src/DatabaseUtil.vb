' Gives the program access to its databases. createConnectionString picks a connection by type
' name and stores it. getDataTable and ExecuteNonQuery then run parameterised SQL through the
' SQLite connection that initSQLiteConnection stored. createConnectionString with "SQLite" must
' therefore run before either helper, because both helpers use that stored connection.
Imports System.Data.SQLite

Class DatabaseUtil

    Public Conn As System.Data.OleDb.OleDbConnection
    Public ConnSql As System.Data.SqlClient.SqlConnection

    Public Adapter1 As System.Data.OleDb.OleDbDataAdapter
    Public Da_MSSQL As System.Data.SqlClient.SqlDataAdapter
    Public sqliteconn As SQLiteConnection
    Public da As SQLiteDataAdapter

    Public OperationType As String = ""



    ''' <summary>
    ''' Builds a connection for the given type name. A name outside the three cases matches nothing
    ''' and leaves every connection field as it was. Exceptions are shown in a message box and not
    ''' rethrown, so the caller gets no failure signal.
    ''' </summary>
    Public Sub createConnectionString(DBType As String, DBConn As String)
        Try
            Select Case DBType

                Case "Access2007"
                    Dim oleBuilder As New System.Data.OleDb.OleDbConnectionStringBuilder
                    oleBuilder.ConnectionString = DBConn
                    ' Puts the Jet password property on top of whatever the caller's string held,
                    ' so it overrides any password already in that string.
                    oleBuilder("Jet OLEDB:Database Password") = "<DATABASE_PASSWORD>"
                    Conn = New System.Data.OleDb.OleDbConnection(oleBuilder.ConnectionString)

                Case "MSSQL"

                Case "SQLite"
                    initSQLiteConnection(DBConn)

            End Select

        Catch ex As Exception
            MessageBox.Show("DatabaseUtil Exception - 45. " + ex.Message, MainForm.APP_Title)
        End Try
    End Sub


    Dim sqlite_connection As SQLiteConnection
    Private Sub initSQLiteConnection(file As String)
        Try

            ' Only builds the connection object, which stays closed here. ExecuteNonQuery opens it
            ' around each command, and the adapter's Fill in getDataTable opens and closes it by
            ' itself.
            sqlite_connection = New SQLiteConnection("Data Source=" + file + ";Version=3")


        Catch ex As Exception
            MessageBox.Show("DatabaseUtil Exception - DatabaseUtil. " + ex.Message, MainForm.APP_Title)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a query on the connection createConnectionString built. The values are bound in
    ''' order to @p0, @p1 and so on.
    ''' </summary>
    Public Function getDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        ' The adapter is kept in the public da field and is replaced on every call.
        da = New SQLiteDataAdapter(createCommand(sql, values))
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Runs a command, or a script of several, with its values bound as in getDataTable.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        ' The shared connection is open only for this one command and is closed in Finally, so a
        ' failing statement still leaves it closed for the next call.
        Using cmd As SQLiteCommand = createCommand(sql, values)
            sqlite_connection.Open()
            Try
                Return cmd.ExecuteNonQuery()
            Finally
                sqlite_connection.Close()
            End Try
        End Using
    End Function

    Private Function createCommand(ByVal sql As String, ByVal values() As Object) As SQLiteCommand
        Dim cmd As New SQLiteCommand(sql, sqlite_connection)
        ' For values (5, "x") this adds @p0 = 5 and @p1 = "x". With no values it adds nothing, so
        ' the SQL must then hold no placeholders.
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Return cmd
    End Function

End Class
