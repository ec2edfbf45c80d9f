<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="EmailSmsAlert.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Configuration.EmailSmsAlert" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzEmailSMSAlert"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzEmailSMSAlert" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnEquipmentType" runat="server" />
            <asp:HiddenField ID="hdnEquipmentId" runat="server" />
            <asp:HiddenField ID="hdnRecordKeyId" runat="server" />
            <asp:HiddenField ID="hdnAlarmCodeLookUpId" runat="server" />
            <asp:HiddenField ID="hdnAlarmType" runat="server" />
            <asp:HiddenField ID="hdnsssUserId" runat="server" />
            <asp:HiddenField ID="hdnLoginComments" runat="server" />
            <asp:HiddenField ID="div_position" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Alerts</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtEquipmentName" runat="server" ReadOnly="true" placeholder="Equipment Name" />
                        <asp:TextBox ID="txtAlertEmailStatus" runat="server" ReadOnly="true" placeholder="Status" />
                        <table id="Table1" runat="server"><tr><th><asp:CheckBox ID="chkAll" runat="server" /> E-mail Alerts</th></tr></table>
                        <div id="dvScroll" runat="server">
                            <asp:GridView ID="GridEmailAlert" runat="server" AutoGenerateColumns="false">
                                <Columns>
                                    <asp:BoundField DataField="AlarmCodeLookUpId" HeaderText="Id" />
                                    <asp:BoundField DataField="AlarmCode" HeaderText="Code" />
                                    <asp:BoundField DataField="AlarmDescription" HeaderText="Alarm / Event" />
                                    <asp:TemplateField HeaderText="E-mail"><ItemTemplate><asp:CheckBox ID="chkAlarmCodeLookUpId" runat="server" /></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step2" runat="server" StepType="Finish">
                        <asp:TextBox ID="txtEquipmentName1" runat="server" ReadOnly="true" placeholder="Equipment Name" />
                        <asp:TextBox ID="txtStatus1" runat="server" ReadOnly="true" placeholder="Status" />
                        <table id="tblHeader0" runat="server"><tr><th><asp:CheckBox ID="CheckBox1" runat="server" /> SMS Alerts</th></tr></table>
                        <div id="dvScrollSMS" runat="server">
                            <asp:GridView ID="GridSMSAlert" runat="server" AutoGenerateColumns="false">
                                <Columns>
                                    <asp:BoundField DataField="AlarmCodeLookUpId" HeaderText="Id" />
                                    <asp:BoundField DataField="AlarmCode" HeaderText="Code" />
                                    <asp:BoundField DataField="AlarmDescription" HeaderText="Alarm / Event" />
                                    <asp:TemplateField HeaderText="SMS"><ItemTemplate><asp:CheckBox ID="chkAlarmCodeLookUpId" runat="server" /></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" />
                    <asp:Button ID="btnStepNext" runat="server" CommandName="MoveNext" Text="SMS Alerts" OnClick="btnStepNext_Click" />
                </StepNavigationTemplate>
                <FinishNavigationTemplate>
                    <asp:Button ID="btnFinishStepNext" runat="server" CommandName="MovePrevious" Text="E-mail Alerts" OnClick="btnFinishStepNext_Click" />
                </FinishNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
