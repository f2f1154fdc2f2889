' Runs MilaVo as the host does, through SMSFactory.PlugSMS, against the private database and the gateway stand-in that ./test starts.
Public Class MilaVoTests
    Private Const Thanks = "Thank You for Shopping with us at Sylalia on "

    ''' <summary>
    ''' The fixed start of the SMS text that both pattern tests expect in the logged message.
    ''' </summary>
    Private Shared Function Query(ByVal sql As String, ParamArray values() As Object) As Object
        ' Each call opens and closes its own connection, binds values in order as @p0, @p1 and so
        ' on, and returns only the first column of the first row.
        Using con = Helper.GetConnection()
            con.Open()
            Dim cmd = Factory.CreateCommand(con)
            cmd.CommandText = sql
            For i = 0 To values.Length - 1
                cmd.Parameters.Add(Factory.CreateParameter(con, "p" & i, values(i)))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function LastSMS() As Object
        ' COALESCE makes an empty AutoSMS table give 0. The result marks where the log stood
        ' before a send, so LoggedSince sees only the rows that send wrote.
        Return Query("SELECT COALESCE(MAX(SMSID), 0) FROM AutoSMS")
    End Function

    ' The AutoSMS rows logged after the given one, a line each.
    Private Shared Function LoggedSince(ByVal last As Object) As String
        ' If no row matches, GROUP_CONCAT gives NULL. Convert.ToString turns that DBNull into an
        ' empty string, which the missing-bill test expects.
        Return Convert.ToString(Query("SELECT GROUP_CONCAT(CONCAT_WS('|', SentTo, PhoneNumber, SentBy, SentToType, EventType, SMSMessage, ResponseText) SEPARATOR '\n') FROM AutoSMS WHERE SMSID > @p0", last))
    End Function

    Private Shared Function NewBill() As Integer
        ' Random.Next excludes its upper bound, so the number falls between 1 and Integer.MaxValue
        ' - 1. It is therefore never 0, the bill number the missing-bill test relies on being
        ' absent.
        Dim number = New Random().Next(1, Integer.MaxValue)
        ' This row uses the same store, terminal, date and series that Send sets, and it carries
        ' the name, phone, user and amount that the first test expects.
        Query("INSERT INTO Bills VALUES (1, 2, '2026-12-01', 'T', @p0, 1234.50, 'Ravi & Sons', '9811122233', 'meena')", number)
        Return number
    End Function

    ' Sends the SMS of that bill number of store 1, terminal 2, 2026-12-01, series T; returns what it logged.
    Private Shared Function Send(ByVal number As Integer) As String
        Dim last = LastSMS()
        Dim sms = SMSFactory.PlugSMS("MilaVo")
        sms.StoreCode = 1
        sms.TerminalNumber = 2
        sms.TransactionDate = #12/1/2026#
        sms.TransactionSeries = "T"
        sms.TransactionNumber = number
        sms.SendSMS()
        Return LoggedSince(last)
    End Function

    <Test>
    Public Sub ABillSendsItsThankYouAndLogsIt()
        Dim number = NewBill()
        ' Regex.Escape keeps the dots and ampersand literal, so only the gateway's running count
        ' is free. For bill 42 the match ends "Bill No:42 Bill Amount : 1234.50|Sent 7 to
        ' 9811122233".
        Assert.That(Send(number), Does.Match("^" & Regex.Escape("Ravi & Sons|9811122233|meena|4|2|" & Thanks & "2026-12-01. Please Share Your Valuable Feedback on feedback@shop.example. Bill No:" & number & " Bill Amount : 1234.50|Sent ") & "\d+ to 9811122233$"))
    End Sub

    <Test>
    Public Sub ABillThatIsNotThereSendsAndLogsNothing()
        Assert.That(Send(0), [Is].Empty)
    End Sub

    <Test>
    Public Sub AnUnreachableGatewayLogsTheError()
        Dim number = NewBill()
        Dim proxy = WebRequest.DefaultWebProxy
        ' Loopback port 1 makes any WebRequest that goes through the default proxy fail to
        ' connect. The Finally block restores the proxy so later tests are not affected.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1")
        Try
            ' The pattern expects empty SentTo and PhoneNumber, SentBy SYLALI, a one-line message
            ' without pipes, and a single space as ResponseText.
            Assert.That(Send(number), Does.Match("^\|\|SYLALI\|4\|2\|[^|\n]+\| $"))
        Finally
            WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub

    <Test>
    Public Sub TestPageSendsTheSeededBill()
        Dim last = LastSMS()
        Using response = CType(WebRequest.Create("http://127.0.0.1:8080/TestPage.aspx").GetResponse(), HttpWebResponse)
            Assert.That(response.StatusCode, [Is].EqualTo(HttpStatusCode.OK))
        End Using
        ' The seeded bill is dated 2014-07-16, and the test expects exactly one logged row sent to
        ' the seeded customer.
        Assert.That(LoggedSince(last), Does.Match("^Asha Menon\|9840012345\|ravi\|4\|2\|" & Thanks & "2014-07-16\..*\|Sent \d+ to 9840012345$"))
    End Sub
End Class
