<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Login.aspx.cs" Inherits="TalveNor.Login" %>
<%@ Register Src="~/User_Controls/ucLogin.ascx" TagPrefix="uc" TagName="ucLogin" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager runat="server" />
        <asp:UpdatePanel ID="UpdtPnlLogin" runat="server">
            <ContentTemplate>
                <uc:ucLogin ID="ucLogin" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
