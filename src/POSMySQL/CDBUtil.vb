Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl

    ''' <summary>
    ''' Opens the connections to the shop's MySQL/MariaDB databases and reads rows from them.
    ''' The server, database and account come from web.config's appSettings.
    ''' </summary>
    Public Class CDBUtil

        ''' <summary>The shop's own database (DBServer, DBName).</summary>
        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("DBServer"), ConfigurationManager.AppSettings("DBName"))
        End Function

        ''' <summary>A database on another server, such as HQ's.</summary>
        Public Function EstablishConnection(ByVal server As String, ByVal databaseName As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder
            builder.Server = server
            builder.Database = databaseName
            builder.UserID = ConfigurationManager.AppSettings("DBUser")
            builder.Password = ConfigurationManager.AppSettings("DBPassword")
            Dim cnn As New MySqlConnection(builder.ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ''' <summary>The rows of a query whose values are given in order as @p0, @p1, ...</summary>
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using cmd As New MySqlCommand(sql, cnn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Using adapter As New MySqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
            End Using
            Return table
        End Function

        ''' <summary>Adds to list one item for each row of the query and returns True, or returns False with the reason in result.</summary>
        Public Function Fill(Of T)(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal list As List(Of T), ByVal item As Func(Of DataRow, T), ByRef result As String, ByVal ParamArray values() As Object) As Boolean
            Try
                For Each row As DataRow In Me.List(sql, cnn, values).Rows
                    list.Add(item(row))
                Next
                Return True
            Catch ex As Exception
                result = ex.Message
                Return False
            End Try
        End Function

    End Class

End Namespace
