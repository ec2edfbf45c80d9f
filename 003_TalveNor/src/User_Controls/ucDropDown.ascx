<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucDropDown.ascx.cs" Inherits="TalveNor.User_Controls.ucDropDown" %>
<asp:DropDownList ID="ddl" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddl_SelectedIndexChanged" />
