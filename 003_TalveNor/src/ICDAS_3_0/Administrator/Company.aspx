<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Company.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.Company" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">function afterpostback() { }</script>
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzCompanyMaster"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzCompanyMaster" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnBeforeCompanyName" runat="server" />
            <asp:HiddenField ID="hdnBeforeCompanyAddress" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:UpdatePanel ID="upnlwzCompanyMasterChild" runat="server">
                <ContentTemplate>
                    <asp:Panel ID="pnlMain" runat="server">
                        <asp:TextBox ID="txtCompanyName" runat="server" MaxLength="100" placeholder="Company Name*" />
                        <textarea id="txtAddress" runat="server" rows="3" maxlength="255" placeholder="Address"></textarea>
                        <ajaxToolkit:AjaxFileUpload ID="fuplLogosmall" runat="server" AllowedFileTypes="png,jpg,jpeg,gif,bmp" MaximumNumberOfFiles="1" OnUploadComplete="fuplLogosmall_UploadComplete" />
                        <span id="RefreshLogo" runat="server"><asp:LinkButton ID="btnLogoRefresh" runat="server" Text="Refresh" OnClick="btnLogoRefresh_Click" /></span>
                        <asp:Image ID="imgLogosmall" runat="server" AlternateText="Logo" />
                    </asp:Panel>
                    <asp:Button ID="btnSave" runat="server" Text="Save" OnClick="btnSave_Click" />
                    <asp:Button ID="btnEdit" runat="server" Text="Edit" OnClick="btnEdit_Click" />
                </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
