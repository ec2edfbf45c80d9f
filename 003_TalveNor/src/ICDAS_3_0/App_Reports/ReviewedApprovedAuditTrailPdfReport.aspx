<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ReviewedApprovedAuditTrailPdfReport.aspx.cs" Inherits="TalveNor.ICDAS_3_0.App_Reports.ReviewedApprovedAuditTrailPdfReport" %>
<!DOCTYPE html>
<html><head runat="server"><title>Report</title></head>
<body onload="document.getElementById('btnDisplayReport').click();">
    <form id="form1" runat="server">
        <asp:Button ID="btnDisplayReport" runat="server" Text="Display" OnClick="btnDisplayReport_Click" style="display:none" />
        <asp:Image ID="imgProcess" runat="server" ImageUrl="~/Images/Reports/Process.png" AlternateText="Please wait" />
        <asp:Image ID="imgSession" runat="server" ImageUrl="~/Images/Reports/Session.png" AlternateText="Session expired" Visible="false" />
        <asp:Image ID="imgDataSet" runat="server" ImageUrl="~/Images/Reports/NoData.png" AlternateText="No data" Visible="false" />
    </form>
</body></html>
