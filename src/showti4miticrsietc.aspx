<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="showti4miticrsietc.aspx.vb" Inherits="Fennoren.TI.Transaction.ShowTI4ValvaLia" %>
<%@ Register Assembly="DevExpress.XtraReports" Namespace="DevExpress.XtraReports.Web" TagPrefix="dx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Transfer In Copy</title>
</head>
<body>
    <form id="form1" runat="server">
        <div id="lblError" runat="server"></div>
        <dx:ReportToolbar ID="ReportToolbar1" runat="server" />
        <dx:ReportViewer ID="rptViewer" runat="server" />
        <asp:Label ID="lblResult" runat="server" Visible="false" />
    </form>
</body>
</html>
