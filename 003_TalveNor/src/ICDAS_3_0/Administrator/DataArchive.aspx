<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="DataArchive.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.DataArchive" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzDataArchive"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzDataArchive" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:DropDownList ID="ddlDepartmentName" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlDepartmentName_SelectedIndexChanged" />
            <asp:TextBox ID="txtDataArchiveDate" runat="server" placeholder="dd-MMM-yyyy" />
            <asp:Button ID="btnArchiveButton" runat="server" Text="Archive" OnClick="btnArchiveButton_Click" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
