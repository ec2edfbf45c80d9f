<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ViewReviewedDataLogPdfReport.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Data_Log_Analysis.ViewReviewedDataLogPdfReport" %>
<!DOCTYPE html>
<html><head runat="server"><title>Report</title></head>
<body onload="document.getElementById('btnDisplayReport').click();">
    <form id="form1" runat="server">
        <asp:HiddenField ID="hdnPostBack" runat="server" />
        <asp:Button ID="btnDisplayReport" runat="server" Text="Display" OnClick="btnDisplayReport_Click" style="display:none" />
        <img id="imgProcess" runat="server" src="~/Images/Reports/Process.png" alt="Please wait" />
        <img id="imgSession" runat="server" src="~/Images/Reports/Session.png" alt="Session expired" visible="false" />
        <img id="imgDataSet" runat="server" src="~/Images/Reports/NoData.png" alt="No data" visible="false" />
    </form>
</body></html>
