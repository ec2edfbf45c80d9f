<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucUserValidation.ascx.cs" Inherits="TalveNor.User_Controls.ucUserValidation" %>
<div class="user_validation">
    <asp:HiddenField ID="hdnValidation" runat="server" Value="1" />
    <div>
        <asp:TextBox ID="txtUsername" runat="server" ReadOnly="true" placeholder="Login Name" />
    </div>
    <div>
        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Password" required="required" />
    </div>
    <div>
        <textarea id="txtComments" runat="server" rows="3" maxlength="250" placeholder="Comments" required="required"></textarea>
    </div>
    <div id="dvMessage" runat="server" visible="false">
        <asp:Label ID="lblMessage" runat="server" />
    </div>
    <div>
        <asp:Button ID="btnContinue" runat="server" Text="Save" OnClick="btnContinue_Click" />
        <asp:Button ID="btnNext" runat="server" Text="Next" OnClick="btnNext_Click" formnovalidate="formnovalidate" />
    </div>
</div>
