<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="UserMaster.aspx.cs" Inherits="TalveNor.Administration.UserMaster" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<%@ Register Src="~/User_Controls/ucDropDown.ascx" TagPrefix="uc" TagName="ucDropDown" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzUserMaster" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnCompnayGroupId" runat="server" />
            <asp:HiddenField ID="hdnCompnayGroupName" runat="server" />
            <asp:HiddenField ID="hdnLoginPassword" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">User</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtUserName" runat="server" MaxLength="100" placeholder="User Name" />
                        <asp:TextBox ID="txtLoginName" runat="server" MaxLength="100" placeholder="Login Name" />
                        <div id="dvPassword" runat="server"><asp:TextBox ID="txtLoginPassword" runat="server" TextMode="Password" MaxLength="50" placeholder="Password" /></div>
                        <uc:ucDropDown ID="ddlCompanyGroup" runat="server" />
                        <asp:CheckBoxList ID="lstCompanyGroup" runat="server" />
                        <uc:ucDropDown ID="ddlUserGroup" runat="server" />
                        <asp:RadioButtonList ID="optRecordStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:RadioButtonList>
                        <asp:TextBox ID="txtPasswordFrequency" runat="server" placeholder="Password Frequency" />
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" />
                    <asp:Button ID="btnStepNext" runat="server" CommandName="MoveNext" Text="Next" />
                </StepNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
