<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Backup.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.Backup" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzBackUp"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzBackUp" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" Value="0" />
            <asp:HiddenField ID="hdnBackupPath" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <asp:Label ID="lblFailedBackup" runat="server" />
                        <asp:Label ID="Label2" runat="server" Text="Last Backup" />
                        <table id="tblHeader0" runat="server"><tr><th>Database Backup</th></tr></table>
                        <asp:GridView ID="grdBackupProcess" runat="server" AutoGenerateColumns="false">
                            <Columns>
                                <asp:BoundField DataField="DataBaseType" HeaderText="Database" />
                                <asp:BoundField DataField="LogDateTime" HeaderText="Request Date Time" />
                                <asp:BoundField DataField="ProcessDateTime" HeaderText="Process Date Time" />
                                <asp:BoundField DataField="Status" HeaderText="Status" />
                            </Columns>
                        </asp:GridView>
                        <asp:Button ID="btnStepNext1" runat="server" Text="Backup Now" CommandName="MoveNext" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        Backing up the database...
                        <asp:Timer ID="Timer1" runat="server" Interval="3000" Enabled="false" OnTick="Timer1_Tick" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step2" runat="server" StepType="Finish">
                        <asp:Label ID="lblBackupMsg" runat="server" />
                        <asp:Label ID="lblMsg" runat="server" />
                        <a id="btnDownload" runat="server" onserverclick="btnDownload_Click">Download Backup</a>
                    </asp:WizardStep>
                </WizardSteps>
                <StartNavigationTemplate></StartNavigationTemplate>
                <StepNavigationTemplate></StepNavigationTemplate>
                <FinishNavigationTemplate></FinishNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
        <Triggers><asp:PostBackTrigger ControlID="wzMain$btnDownload" /></Triggers>
    </asp:UpdatePanel>
</asp:Content>
