<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Company.aspx.cs" Inherits="TalveNor.Administration.Company" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<%@ Register Src="~/User_Controls/ucDropDown.ascx" TagPrefix="uc" TagName="ucDropDown" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzCompany" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnAttachFileValue" runat="server" />
            <asp:HiddenField ID="hdnAttachPostedFile" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Details</a>
            <span id="lStep3" runat="server" visible="false"><a id="aStep3" runat="server" class="disabled">Logo</a></span>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:Panel ID="pnlCompanyGroup" runat="server" Visible="false"><uc:ucDropDown ID="ddlCompanyGroup" runat="server" /></asp:Panel>
                        <asp:Label ID="lblCompanyName" runat="server" Text="Company*" />
                        <asp:TextBox ID="txtCompanyName" runat="server" MaxLength="100" />
                        <asp:TextBox ID="txtCompanyCode" runat="server" MaxLength="20" placeholder="Code" />
                        <asp:Panel ID="pnlMaxLevel" runat="server" Visible="false">
                            <asp:TextBox ID="txtTelephone" runat="server" MaxLength="100" placeholder="Telephone" />
                            <asp:TextBox ID="txtFax" runat="server" MaxLength="100" placeholder="Fax" />
                            <asp:TextBox ID="txtEmail" runat="server" MaxLength="100" placeholder="E-mail" />
                            <asp:TextBox ID="txtWeb" runat="server" MaxLength="100" placeholder="Web" />
                        </asp:Panel>
                        <asp:TextBox ID="txtCompanyAddress" runat="server" MaxLength="255" placeholder="Address" />
                        <uc:ucDropDown ID="ddlGeographicalGroup" runat="server" />
                        <asp:TextBox ID="txtPincode" runat="server" MaxLength="25" placeholder="Pincode" />
                        <asp:RadioButtonList ID="optRecordStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:RadioButtonList>
                        <asp:Panel ID="Panel1" runat="server">
                            <asp:TextBox ID="txtDetails1" runat="server" MaxLength="100" placeholder="Registry" />
                            <asp:TextBox ID="txtDetails2" runat="server" MaxLength="100" placeholder="Value" />
                        </asp:Panel>
                        <asp:Panel ID="pnlRegistry2" runat="server" Visible="false"><asp:TextBox ID="txtDetails3" runat="server" MaxLength="100" /><asp:TextBox ID="txtDetails4" runat="server" MaxLength="100" /></asp:Panel>
                        <asp:Panel ID="pnlRegistry3" runat="server" Visible="false"><asp:TextBox ID="txtDetails5" runat="server" MaxLength="100" /><asp:TextBox ID="txtDetails6" runat="server" MaxLength="100" /></asp:Panel>
                        <asp:Panel ID="pnlRegistry4" runat="server" Visible="false"><asp:TextBox ID="txtDetails7" runat="server" MaxLength="100" /><asp:TextBox ID="txtDetails8" runat="server" MaxLength="100" /></asp:Panel>
                        <asp:Panel ID="pnlRegistry5" runat="server" Visible="false"><asp:TextBox ID="txtDetails9" runat="server" MaxLength="100" /><asp:TextBox ID="txtDetails10" runat="server" MaxLength="100" /></asp:Panel>
                        <asp:Panel ID="pnlRegistry6" runat="server" Visible="false"><asp:TextBox ID="txtDetails11" runat="server" MaxLength="110" /><asp:TextBox ID="txtDetails12" runat="server" MaxLength="120" /></asp:Panel>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step2" runat="server" StepType="Step">
                        <asp:Label ID="lblCompanyDisplayName" runat="server" />
                        <asp:TextBox ID="txtCompanyDisplayName" runat="server" ReadOnly="true" />
                        <ajaxToolkit:AjaxFileUpload ID="fuplLogosmall" runat="server" AllowedFileTypes="png,jpg,jpeg,gif,bmp" MaximumNumberOfFiles="1" OnUploadComplete="fuplLogosmall_UploadComplete" />
                        <asp:LinkButton ID="btnLogoRefresh" runat="server" Text="Refresh" OnClick="btnLogoRefresh_Click" />
                        <asp:Image ID="imgLogosmall" runat="server" />
                        <ajaxToolkit:AjaxFileUpload ID="fuplLogobig" runat="server" AllowedFileTypes="png,jpg,jpeg,gif,bmp" MaximumNumberOfFiles="1" OnUploadComplete="fuplLogobig_UploadComplete" />
                        <asp:LinkButton ID="btnBannerRefresh" runat="server" Text="Refresh" OnClick="btnBannerRefresh_Click" />
                        <asp:Image ID="imgLogobig" runat="server" />
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" Text="Previous" OnClick="btnStepPrevious_Click" />
                    <asp:Button ID="btnStepNext" runat="server" Text="Next" OnClick="btnStepNext_Click" />
                </StepNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
