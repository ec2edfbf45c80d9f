<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="Register.aspx.cs" Inherits="TalveNor.ChangePassword" %>
<%@ Register Src="~/User_Controls/ucChangePassword.ascx" TagPrefix="uc" TagName="ucChangePassword" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
    <script type="text/javascript">
        // The pages' messages (GeneralFunction.BootBoxAlert) as plain alerts.
        var bootbox = window.bootbox || { alert: function (strMessage) { alert(strMessage); } };
        // After the change the half-open session ends (LogOut) and the user signs in anew.
        function RediretToHomePage() {
            alert('PASSWORD CHANGED SUCCESSFULLY. PLEASE LOGIN WITH THE NEW PASSWORD');
            window.location = 'LogOut';
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="UpdtPnlChangePwd" runat="server">
            <ContentTemplate>
                <uc:ucChangePassword ID="ucChangePassword" runat="server" />
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
