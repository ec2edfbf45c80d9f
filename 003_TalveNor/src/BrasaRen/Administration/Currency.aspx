<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Currency.aspx.cs" Inherits="BrasaRen.Administration.Currency" %>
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
            <a id="aStep2" runat="server" class="disabled">Currency</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtCurrencyName" runat="server" MaxLength="50" placeholder="Currency Name" />
                        <asp:TextBox ID="txtCurrencyCode" runat="server" MaxLength="10" placeholder="Currency Code" />
                        <asp:TextBox ID="txtCurrencySub" runat="server" MaxLength="50" placeholder="Sub Unit" />
                        <asp:RadioButtonList ID="optBaseCurrency" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">No</asp:ListItem><asp:ListItem>Yes</asp:ListItem></asp:RadioButtonList>
                        <asp:TextBox ID="txtCurrencyValue" runat="server" placeholder="Value" />
                        <asp:DropDownList ID="cmbConversionFactor" runat="server"><asp:ListItem Value="*">Multiply</asp:ListItem><asp:ListItem Value="/">Divide</asp:ListItem></asp:DropDownList>
                        <asp:RadioButtonList ID="optRecordStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:RadioButtonList>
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
