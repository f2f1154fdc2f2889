' Stand-in for the retail host's library: the interface that its transaction SMS plug-ins implement.
Namespace Fennoren.Shopaid.Interfaces
    Public Interface ITransactionSMS
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Sub SendSMS()
    End Interface
End Namespace
