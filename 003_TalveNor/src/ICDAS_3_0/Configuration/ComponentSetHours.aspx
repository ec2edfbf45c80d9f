<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="ComponentSetHours.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Configuration.ComponentSetHours" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzComponenetSetHours"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzComponenetSetHours" runat="server">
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
            <a id="aStep2" runat="server" class="disabled">Component Hours</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <div id="dvControl" runat="server"><uc:ucSearchGrid ID="ucSearchGrid" runat="server" /></div>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtEquipmentName" runat="server" ReadOnly="true" placeholder="Equipment Name" />
                        <asp:TextBox ID="txtEquipmentId" runat="server" ReadOnly="true" placeholder="IP Address" />
                        <asp:TextBox ID="txtLoginInterval" runat="server" ReadOnly="true" placeholder="Log Interval" />
                        <asp:TextBox ID="txtEquipmentType" runat="server" ReadOnly="true" placeholder="Equipment Type" />
                        <table id="tblHeader0" runat="server"><tr><th>Components</th></tr></table>
                        <div id="dvScroll" runat="server">
                            <asp:GridView ID="grdComRun" runat="server" AutoGenerateColumns="false">
                                <Columns>
                                    <asp:BoundField DataField="EquipmentComponentRunningHoursId" HeaderText="Id" />
                                    <asp:BoundField DataField="EquipmentMasterId" HeaderText="Equipment Id" />
                                    <asp:BoundField DataField="ComponentRunningHoursId" HeaderText="Component Id" />
                                    <asp:BoundField DataField="RunHours" HeaderText="Run Hours" />
                                    <asp:BoundField DataField="Name" HeaderText="Component" />
                                    <asp:TemplateField HeaderText="Set Run Hours"><ItemTemplate><asp:TextBox ID="txtSetRunHours" runat="server" MaxLength="9" Text='<%# Eval("SetRunHours") %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkEquipmentComponentRunningHoursId" runat="server" AutoPostBack="true" OnCheckedChanged="chkEquipmentComponentRunningHoursId_CheckedChanged" /></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
                        <asp:TextBox ID="txtRunningHoursIds" runat="server" CssClass="hidden" />
                        <asp:TextBox ID="txtUsername" runat="server" ReadOnly="true" placeholder="Login Name" />
                        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Password" />
                        <textarea id="txtComments" runat="server" rows="3" maxlength="250" placeholder="Comments"></textarea>
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" formnovalidate="formnovalidate" />
                </StepNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
