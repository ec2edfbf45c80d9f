<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucMneu.ascx.cs" Inherits="TalveNor.User_Controls.ucMenu" %>
<div id="sidebar-menu" class="main_menu_side main_menu">
    <asp:Label ID="lblMenu" runat="server" />
</div>
