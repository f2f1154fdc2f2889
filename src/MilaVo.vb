Imports Fennoren.Web.Help
Imports System.Net
Imports System.IO
Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Data4Sql
Imports System.Xml

''' <summary>
''' Implements the transaction-SMS interface. The five properties identify one bill. SendSMS looks
''' that bill up, texts the customer through an HTTP GET, and records the outcome as an AutoSMS row.
''' </summary>
Public Class MilaVo
    Implements Fennoren.Shopaid.Interfaces.ITransactionSMS

    ''' <summary>
    ''' These fields back the interface properties and should all be set before SendSMS, because
    ''' they become the stored procedure's parameters.
    ''' </summary>
    Dim SMS_StoreCode As Integer
    Dim SMS_TerminalNumber As Integer
    Dim SMS_TransactionDate As DateTime
    Dim SMS_TransactionNumber As Integer
    Dim SMS_TransactionSeries As String
    Dim HttpWebReq As HttpWebRequest
    Dim HttpWebResp As System.Net.HttpWebResponse
    Dim SR As IO.StreamReader
    ''' <summary>
    ''' The response and sender fields are read by the catch block. A failure before the gateway
    ''' call logs whatever they hold at that moment: the initial single space, or values left over
    ''' from an earlier call on this instance.
    ''' </summary>
    Dim URL As String = " "
    Dim StrResponse As String = " "
    Dim UserID As String = " "
    Dim Password As String = " "
    Dim Sender As String = " "
    Dim Result As String = " "
    Dim Con As System.Data.Common.DbConnection
    Dim Cmd As System.Data.Common.DbCommand
    Dim ASMS As AutoSMS
    Dim SMSXML As System.Xml.XmlDocument
    Dim SMSNode As XmlNode
    Dim Message As String = " "
    Dim OtherMobiles As String
    Dim SendSMS2Others As Integer = 0
    Dim OtherMobileNumbers() As String

    ''' <summary>
    ''' Opens a connection, runs the lookup procedure, and parses its XML. When a BillDetails node
    ''' exists, it reads per-store gateway settings, sends the text, and saves a record. Any
    ''' exception is saved as a record instead.
    ''' </summary>
    Public Sub SendSMS() Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.SendSMS
        Try
            Con = Helper.GetConnection
            ' The connection is opened only if it is not already open. The Finally block closes it
            ' in every case.
            If Not Con.State = ConnectionState.Open Then Con.Open()
            Cmd = Factory.CreateCommand(Con)

            With Cmd
                .Connection = Con
                .CommandType = CommandType.StoredProcedure
                .CommandText = "ssp_TSMS_GetCustomerDetails"
                .Parameters.Add(Factory.CreateParameter(Con, "StoreCode", SMS_StoreCode))
                .Parameters.Add(Factory.CreateParameter(Con, "TerminalNumber", SMS_TerminalNumber))
                .Parameters.Add(Factory.CreateParameter(Con, "BillDate", SMS_TransactionDate))
                .Parameters.Add(Factory.CreateParameter(Con, "BillSeries", SMS_TransactionSeries))
                .Parameters.Add(Factory.CreateParameter(Con, "BillNumber", SMS_TransactionNumber))
            End With

            ' A DBNull scalar gives an empty string, so nothing is sent. A missing row returns
            ' Nothing, which throws here and is logged by the catch block.
            Result = Cmd.ExecuteScalar.ToString
            If Not Result = "" Then
                SMSXML = New XmlDocument
                SMSXML.LoadXml(Result)
                ' The "//" search scans the whole document and takes the first match. No match
                ' means no SMS and no record.
                SMSNode = SMSXML.DocumentElement.SelectSingleNode("//BillInfo/BillDetails")

                If Not SMSNode Is Nothing Then
                    ' The credentials and sender name are per-store settings read over the same
                    ' open connection.
                    UserID = Helper.GetWebSettingsOptionValue("SMSUserID", SMS_StoreCode, Con, Nothing)
                    Password = Helper.GetWebSettingsOptionValue("SMSPassword", SMS_StoreCode, Con, Nothing)
                    Sender = Helper.GetWebSettingsOptionValue("SMSSender", SMS_StoreCode, Con, Nothing)
                    ' Each attribute lookup throws if that attribute is absent, which sends
                    ' control to the catch block.
                    Message = "Thank You for Shopping with us at Sylalia on " &
                    SMSNode.Attributes("BDate").Value &
                    ". Please Share Your Valuable Feedback on feedback@shop.example. Bill No:" & _
                    SMSNode.Attributes("BillNumber").Value & " Bill Amount : " & _
                    SMSNode.Attributes("BillAmount").Value
                    ' Every query value is percent-encoded, so spaces or "&" in the message cannot
                    ' split the query. For example, "A & B" becomes "A%20%26%20B".
                    URL = "http://hpsms.dial4sms.com/api/web2sms.php?username=" & _
                    EncodeQueryValue(UserID) & "&password=" & EncodeQueryValue(Password) & "&to=" & EncodeQueryValue(SMSNode.Attributes("CAMobile").Value) & _
                    "&sender=" & EncodeQueryValue(Sender) & "&message=" & EncodeQueryValue(Message)

                    HttpWebReq = DirectCast(HttpWebRequest.Create(URL), HttpWebRequest)
                    ' An error HTTP status raises a WebException here, so only a successful reply
                    ' body reaches the success record.
                    HttpWebResp = DirectCast(HttpWebReq.GetResponse, HttpWebResponse)
                    SR = New StreamReader(HttpWebResp.GetResponseStream)
                    StrResponse = SR.ReadToEnd
                    SR.Close()

                    ' The success record stores the gateway's raw reply along with the customer
                    ' name, mobile, and user taken from the bill XML.
                    ASMS = New AutoSMS(Con)
                    ASMS.SMSDate = Helper.GetDateTime
                    ASMS.SentTo = SMSNode.Attributes("CustomerName").Value
                    ASMS.SentToType = 4
                    ASMS.SentBy = SMSNode.Attributes("UserName").Value
                    ASMS.EventType = 2
                    ASMS.SMSMessage = Message
                    ASMS.PhoneNumber = SMSNode.Attributes("CAMobile").Value
                    ASMS.ResponseText = StrResponse
                    ASMS.Update()
                End If
            End If
        Catch ex As Exception
            ' The failure record keeps the exception text as the message and leaves the recipient
            ' name and phone blank.
            ASMS = New AutoSMS(Con)
            ASMS.SMSDate = Helper.GetDateTime
            ASMS.SentTo = ""
            ASMS.SentToType = 4
            ASMS.SentBy = Sender
            ASMS.EventType = 2
            ASMS.SMSMessage = ex.Message
            ASMS.PhoneNumber = ""
            ASMS.ResponseText = StrResponse
            ASMS.Update()
        Finally
            If Not Con Is Nothing Then
                Con.Close()
            End If
            If Not SR Is Nothing Then
                SR.Close()
            End If
            If Not HttpWebResp Is Nothing Then
                HttpWebResp.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string, so an unset setting yields an empty query value instead of
    ''' an exception.
    ''' </summary>
    Private Shared Function EncodeQueryValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return System.Uri.EscapeDataString(value)
    End Function

    ''' <summary>
    ''' The interface properties pass values straight through to the fields without any validation.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.StoreCode
        Get
            Return SMS_StoreCode
        End Get
        Set(ByVal value As Integer)
            SMS_StoreCode = value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TerminalNumber
        Get
            Return SMS_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            SMS_TerminalNumber = value
        End Set
    End Property

    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionDate
        Get
            Return SMS_TransactionDate
        End Get
        Set(ByVal value As Date)
            SMS_TransactionDate = value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionNumber
        Get
            Return SMS_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            SMS_TransactionNumber = value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionSeries
        Get
            Return SMS_TransactionSeries
        End Get
        Set(ByVal value As String)
            SMS_TransactionSeries = value
        End Set
    End Property

End Class
