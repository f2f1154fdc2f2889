' Stand-in for the retail host's library: its database connection, store settings and clock.
Namespace Fennoren.Web.Help
    Public Class Helper
        Public Shared Function GetConnection() As DbConnection
            Return New MySqlConnector.MySqlConnection(ConfigurationManager.ConnectionStrings("Shopaid").ConnectionString)
        End Function

        Public Shared Function GetWebSettingsOptionValue(ByVal optionName As String, ByVal storeCode As Integer, ByVal connection As DbConnection, ByVal transaction As DbTransaction) As String
            Dim cmd = Shopaid.Data4Sql.Factory.CreateCommand(connection)
            cmd.Transaction = transaction
            cmd.CommandText = "SELECT OptionValue FROM WebSettings WHERE StoreCode = @StoreCode AND OptionName = @OptionName"
            cmd.Parameters.Add(Shopaid.Data4Sql.Factory.CreateParameter(connection, "StoreCode", storeCode))
            cmd.Parameters.Add(Shopaid.Data4Sql.Factory.CreateParameter(connection, "OptionName", optionName))
            Return Convert.ToString(cmd.ExecuteScalar())
        End Function

        Public Shared Function GetDateTime() As DateTime
            Return DateTime.Now
        End Function
    End Class
End Namespace
