<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="CompanyInformation.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.CompanyInformation" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h3><asp:Label ID="lblFormTitle" runat="server" Text="Company Information" /></h3>
    <asp:Label ID="lblApplicationVersion" runat="server" />
</asp:Content>
