<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucLogin.ascx.cs" Inherits="TalveNor.User_Controls.ucLogin" %>
<div class="login_form">
    <h1>Login</h1>
    <div>
        <asp:TextBox ID="txtLoginName" runat="server" MaxLength="100" placeholder="Login Name" />
    </div>
    <div>
        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Password" />
    </div>
    <div id="divRememberMe" runat="server">
        <asp:CheckBox ID="chkRememberMe" runat="server" Text="Remember Me" />
    </div>
    <div id="divForgotPassword" runat="server">Forgot your password? Please contact the administrator.</div>
    <div id="divRegistration" runat="server">New user? Please contact the administrator.</div>
    <div>
        <asp:Button ID="btnLogin" runat="server" Text="Log in" OnClick="btnLogin_Click" />
    </div>
    <div id="dvMessage" runat="server" visible="false">
        <asp:Label ID="lblMessage" runat="server" />
    </div>
    <asp:Timer ID="tmrLogin" runat="server" Interval="100" Enabled="false" OnTick="tmrLogin_Tick" />
    <div id="divImage" runat="server" visible="false">
        <img id="imgloading" runat="server" src="~/Images/loading.gif" alt="Signing in..." />
    </div>
    <div id="divVersion" runat="server">
        <asp:Label ID="lblVersion" runat="server" />
    </div>
</div>
