<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Restore_History_Database.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.Restore_History_Database" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzRestoreHistoryDB"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzRestoreHistoryDB" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" Value="0" />
            <asp:HiddenField ID="hdnBackupPath" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:Label ID="lblRestoreHistroyDB" runat="server" Text="Restore History Database" />
            <asp:Label ID="lblNote" runat="server" Text="Note: the server service restores the history database from the path set in Application Setup." />
            <asp:Button ID="btnGenerateRequest" runat="server" Text="Generate Request" OnClick="btnGenerateRequest_Click" />
            <table id="tblHeader0" runat="server">
                <tr><th>Request Date Time</th><th>Status</th><th>Status Description</th></tr>
                <tr><td><asp:Label ID="lblWriteDateTime" runat="server" /></td><td><asp:Label ID="lblStatus" runat="server" /></td><td><asp:Label ID="lblStatusDecription" runat="server" /></td></tr>
            </table>
            <asp:Button ID="btnRefresh" runat="server" Text="Refresh" OnClick="btnRefresh_Click" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
