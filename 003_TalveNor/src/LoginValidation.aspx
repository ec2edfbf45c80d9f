<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="LoginValidation.aspx.cs" Inherits="TalveNor.LoginValidation" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="upPanel" runat="server">
            <ContentTemplate>
                <p>VERIFYING YOUR LOGIN, PLEASE WAIT...</p>
                <asp:Timer ID="tmrValidation" runat="server" Interval="2000" OnTick="tmrValidation_Tick" />
                <asp:Button ID="btnRedirect" runat="server" Text="Back to Login" OnClick="btnRedirect_Click" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
