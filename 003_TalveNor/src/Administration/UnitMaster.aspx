<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="UnitMaster.aspx.cs" Inherits="TalveNor.Administration.UnitMaster" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzMain" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Unit</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtUnitName" runat="server" MaxLength="100" placeholder="Unit Name" />
                        <asp:TextBox ID="txtUnitNameAlias" runat="server" MaxLength="100" placeholder="Unit Alias" />
                        <asp:TextBox ID="txtUnitDetails" runat="server" MaxLength="255" placeholder="Details" />
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" />
                    <asp:Button ID="btnStepNext" runat="server" CommandName="MoveNext" Text="Next" />
                </StepNavigationTemplate>
            </asp:Wizard>
            <%-- Outside the template: the code-behind uses it as a field of the page. --%>
            <asp:Label ID="lblLastModication" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
