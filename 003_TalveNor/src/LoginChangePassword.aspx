<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="LoginChangePassword.aspx.cs" Inherits="TalveNor.LoginChangePassword" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        // The change is recorded as a log-out: the user signs in anew with the new password.
        function RediretToHomePage() {
            alert('PASSWORD CHANGED SUCCESSFULLY. PLEASE LOGIN WITH THE NEW PASSWORD');
            window.location = 'LogOut';
        }
    </script>
    <asp:UpdatePanel ID="upnlwzLoginChangePassword" runat="server">
        <ContentTemplate>
            <h3><asp:Label ID="lblFormTitle" runat="server" Text="Change Password" /></h3>
            <div>
                <asp:TextBox ID="txtLoginName" runat="server" ReadOnly="true" placeholder="Login Name" />
            </div>
            <div>
                <asp:TextBox ID="txtLoginPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Current Password" />
            </div>
            <div>
                <asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="New Password" />
            </div>
            <div>
                <asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Confirm Password" />
            </div>
            <div>
                <asp:Button ID="btnSave" runat="server" Text="Save" OnClick="btnSave_Click" />
            </div>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
