' Stand-in for the retail host's library: commands and parameters for its database.
Namespace Fennoren.Shopaid.Data4Sql
    Public Class Factory
        Public Shared Function CreateCommand(ByVal connection As DbConnection) As DbCommand
            Return connection.CreateCommand()
        End Function

        Public Shared Function CreateParameter(ByVal connection As DbConnection, ByVal name As String, ByVal value As Object) As DbParameter
            Dim parameter = connection.CreateCommand().CreateParameter()
            parameter.ParameterName = name
            parameter.Value = value
            Return parameter
        End Function
    End Class
End Namespace
