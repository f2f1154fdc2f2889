<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="TestPage.aspx.vb" Inherits="Fennoren.SMS.Transaction.TestPage" %>
<html>
<body>
    <form id="form1" runat="server">
    </form>
</body>
</html>
