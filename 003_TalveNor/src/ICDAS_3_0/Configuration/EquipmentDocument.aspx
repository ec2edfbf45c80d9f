<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="EquipmentDocument.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Configuration.Equipment_Document" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzEmailDocument"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzEmailDocument" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnEquipmentId" runat="server" />
            <asp:HiddenField ID="hdnBiometricIPAddress" runat="server" />
            <asp:HiddenField ID="hdnUpdatedUsers" runat="server" />
            <asp:HiddenField ID="hdnUpdatedCardNo" runat="server" />
            <asp:HiddenField ID="hdnBranchId" runat="server" />
            <asp:HiddenField ID="hdnOldSelectedUsers" runat="server" />
            <asp:HiddenField ID="hdncomments" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Documents</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <div id="dvControl" runat="server"><uc:ucSearchGrid ID="ucSearchGrid" runat="server" /></div>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtEquipmentName" runat="server" ReadOnly="true" placeholder="Equipment Name" />
                        <asp:TextBox ID="txtEquipmentType" runat="server" ReadOnly="true" placeholder="Equipment Type" />
                        <asp:TextBox ID="txtEquipmentId" runat="server" ReadOnly="true" placeholder="IP Address" />
                        <asp:TextBox ID="txtStatus" runat="server" ReadOnly="true" placeholder="Status" />
                        <ajaxToolkit:AjaxFileUpload ID="fuplLogosmall" runat="server" OnUploadComplete="fuplLogosmall_UploadComplete" />
                        <asp:LinkButton ID="btnLogoRefresh" runat="server" OnClick="btnLogoRefresh_Click">Refresh</asp:LinkButton>
                        <table id="tblHeader0" runat="server"><tr><th>Documents</th></tr></table>
                        <asp:GridView ID="grdViewUploadedFiles" runat="server" AutoGenerateColumns="false" OnRowCommand="grdViewUploadedFiles_RowCommand">
                            <Columns>
                                <asp:TemplateField HeaderText="Document"><ItemTemplate><asp:HyperLink ID="lnkDocument" runat="server" Target="_blank" NavigateUrl='<%# Eval("DocumentCaption") %>' Text='<%# Eval("DocumentFile") %>' /></ItemTemplate></asp:TemplateField>
                                <asp:TemplateField HeaderText="Delete"><ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" CommandName="DeleteDoc" CommandArgument='<%# Eval("DocumentFile") %>' OnClientClick="return confirm('DELETE THE DOCUMENT?');">Delete</asp:LinkButton></ItemTemplate></asp:TemplateField>
                            </Columns>
                        </asp:GridView>
                        <asp:Button ID="btnSave" runat="server" Text="Save" OnClick="btnSave_Click" Visible="false" />
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" />
                </StepNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
