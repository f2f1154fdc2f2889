''' <summary>
''' Loads the "MilaVo" plugin through SMSFactory, fills in one fixed bill's store, terminal, date,
''' series and number, and sends its SMS on every page load.
''' </summary>
Public Class TestPage
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim obj As Fennoren.Shopaid.Interfaces.ITransactionSMS
        obj = Fennoren.Shopaid.SMS.SMSFactory.PlugSMS("MilaVo")
        obj.StoreCode = 1
        obj.TerminalNumber = 1
        obj.TransactionDate = "2014-07-16"
        obj.TransactionSeries = "SD"
        obj.TransactionNumber = 7
        obj.SendSMS()
    End Sub

End Class
