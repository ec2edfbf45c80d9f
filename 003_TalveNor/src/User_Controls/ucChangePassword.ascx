<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucChangePassword.ascx.cs" Inherits="TalveNor.User_Controls.ucChangePassword" %>
<div class="login_form">
    <h1><asp:Label ID="lblTitle" runat="server" Text="Change Password" /></h1>
    <p><asp:Label ID="lblAlertMessage" runat="server" Text="PLEASE CHANGE YOUR PASSWORD TO CONTINUE" /></p>
    <asp:HiddenField ID="hdnUserName" runat="server" />
    <asp:HiddenField ID="hdnAuditTrail" runat="server" />
    <div>
        <asp:TextBox ID="txtLoginName" runat="server" ReadOnly="true" placeholder="Login Name" />
    </div>
    <div>
        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Current Password" />
    </div>
    <div>
        <asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="New Password" />
    </div>
    <div>
        <asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Confirm Password" />
    </div>
    <div>
        <asp:Button ID="btnChangePassword" runat="server" Text="Change Password" OnClick="btnChangePassword_Click" />
    </div>
    <div id="divForgotPassword" runat="server" visible="false">Forgot your password? Please contact the administrator.</div>
    <div id="dvMessage" runat="server" visible="false">
        <asp:Label ID="lblMessage" runat="server" />
    </div>
</div>
