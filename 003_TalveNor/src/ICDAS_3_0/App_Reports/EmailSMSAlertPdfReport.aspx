<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="EmailSMSAlertPdfReport.aspx.cs" Inherits="TalveNor.ICDAS_3_0.App_Reports.EmailSMSAlertPdfReport" %>
<!DOCTYPE html>
<html>
<head><title>E-mail / SMS Alert Equipment List</title></head>
<body onload="document.getElementById('btnDisplayReport').click();">
    <form id="form1" runat="server">
        <asp:Button ID="btnDisplayReport" runat="server" Text="Display Report" OnClick="btnDisplayReport_Click" style="display:none" />
        <img id="imgProcess" runat="server" alt="Generating report" />
        <img id="imgSession" runat="server" alt="Session expired" visible="false" />
        <img id="imgDataSet" runat="server" alt="No records" visible="false" />
    </form>
</body>
</html>
