' Stand-in for the retail host's library: a row of its log of the SMS it sent.
Namespace Fennoren.Shopaid
    Public Class AutoSMS
        Private ReadOnly Con As DbConnection

        Public Sub New(ByVal connection As DbConnection)
            Con = connection
        End Sub

        Public Property SMSDate As DateTime
        Public Property SentTo As String
        Public Property SentToType As Integer
        Public Property SentBy As String
        Public Property EventType As Integer
        Public Property SMSMessage As String
        Public Property PhoneNumber As String
        Public Property ResponseText As String

        Public Sub Update()
            Dim values As New Dictionary(Of String, Object) From {
                {"SMSDate", SMSDate}, {"SentTo", SentTo}, {"SentToType", SentToType}, {"SentBy", SentBy},
                {"EventType", EventType}, {"SMSMessage", SMSMessage}, {"PhoneNumber", PhoneNumber}, {"ResponseText", ResponseText}}
            Dim cmd = Data4Sql.Factory.CreateCommand(Con)
            cmd.CommandText = "INSERT INTO AutoSMS (" & String.Join(", ", values.Keys) & ") VALUES (@" & String.Join(", @", values.Keys) & ")"
            For Each value In values
                cmd.Parameters.Add(Data4Sql.Factory.CreateParameter(Con, value.Key, value.Value))
            Next
            cmd.ExecuteNonQuery()
        End Sub
    End Class
End Namespace
