' Stand-in for the POSMySQL.POSControl library of the larger inventory program: its database helper
' (connections from src/Web.config, query results as tables) and its number-format settings.
Namespace POSMySQL.POSControl

    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("LocalDBServer"), ConfigurationManager.AppSettings("LocalDBName"))
        End Function

        Public Function EstablishConnection(ByVal server As String, ByVal databaseName As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder With {
                .Server = server, .Database = databaseName, .SslMode = MySqlSslMode.Disabled, .CharacterSet = "utf8mb4",
                .UserID = ConfigurationManager.AppSettings("DBUser"), .Password = ConfigurationManager.AppSettings("DBPassword")}
            Dim connection As New MySqlConnection(builder.ConnectionString)
            connection.Open()
            Return connection
        End Function

        Public Function List(ByVal sql As String, ByVal connection As MySqlConnection) As DataTable
            Dim table As New DataTable
            Using adapter As New MySqlDataAdapter(sql, connection)
                adapter.Fill(table)
            End Using
            Return table
        End Function

    End Class

    ' The page hands these over and reads nothing back, so the stand-in keeps no settings.
    Public Class FormatClass
    End Class

    Public Class UtilityFunction
        Public Sub FormatParam(ByVal formatObject As FormatClass, ByVal langID As Integer, ByVal connection As MySqlConnection)
        End Sub
    End Class

End Namespace
