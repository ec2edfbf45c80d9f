<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="SystemDiagnosis.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.SystemDiagnosis" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">function afterpostback() { } function afterpostback1() { }</script>
    <asp:UpdatePanel ID="upnlwzSystemDiagnosis" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnBusinessUnitId" runat="server" />
            <asp:HiddenField ID="hdnBranchId" runat="server" />
            <asp:HiddenField ID="hdnCompanyCode" runat="server" />
            <asp:HiddenField ID="hdnComments" runat="server" />
            <asp:HiddenField ID="div_position" runat="server" />
            <asp:HiddenField ID="div_position1" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" Text="System Diagnosis" /></h3>
            <a id="aStep1" runat="server" class="selected">Local Service</a>
            <a id="aStep2" runat="server" class="disabled">Server Service</a>
            <asp:UpdatePanel ID="UpdtPnlWzApplication" runat="server" UpdateMode="Conditional">
                <ContentTemplate>
                    <div id="dvmain" runat="server">
                        <asp:Button ID="btnStartStop" runat="server" Text="STOP" ToolTip="Stop Diagnosis" OnClick="btnStartStop_Click" />
                        <asp:Button ID="btnReset" runat="server" Text="Reset" OnClick="btnReset_Click" />
                        <asp:Button ID="btnRestartServerService" runat="server" Text="Restart Server Service" OnClick="btnRestartServerService_Click" />
                        <asp:DropDownList ID="ddlCommGroup" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCommGroup_SelectedIndexChanged" />
                        <asp:Button ID="btnRestartLocalService" runat="server" Text="Restart Local Service" OnClick="btnRestartLocalService_Click" />
                    </div>
                    <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                        <WizardSteps>
                            <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                                <table id="tblHeader0" runat="server"><tr><th>Equipment Status</th></tr></table>
                                <div id="dvScroll" runat="server">
                                    <asp:GridView ID="grdEqiupmentStatus" runat="server" AutoGenerateColumns="false">
                                        <Columns>
                                            <asp:BoundField DataField="EquipmentName" HeaderText="Equipment" />
                                            <asp:BoundField DataField="StatusOnline" HeaderText="Online" />
                                            <asp:BoundField DataField="ServiceStatus" HeaderText="Service" />
                                            <asp:BoundField DataField="LogStatus" HeaderText="Data Log" />
                                            <asp:BoundField DataField="AlarmLogsStatus" HeaderText="Alarm Log" />
                                            <asp:BoundField DataField="RealTime" HeaderText="Real Time" />
                                            <asp:BoundField DataField="BioMetric" HeaderText="Biometric" />
                                            <asp:BoundField DataField="MSMQStatus" HeaderText="MSMQ" />
                                            <asp:BoundField DataField="LastLogDateTime" HeaderText="Last Log" />
                                        </Columns>
                                    </asp:GridView>
                                </div>
                            </asp:WizardStep>
                            <asp:WizardStep ID="Step1" runat="server" StepType="Finish">
                                <table id="tblHeader" runat="server"><tr><th>Server Service Status</th></tr></table>
                                <div id="dvScroll1" runat="server">
                                    <asp:GridView ID="grdServiceStatus" runat="server" AutoGenerateColumns="false">
                                        <Columns>
                                            <asp:BoundField DataField="Service Step" HeaderText="Service Step" />
                                            <asp:BoundField DataField="Service Step Value" HeaderText="Service Step Value" />
                                        </Columns>
                                    </asp:GridView>
                                </div>
                            </asp:WizardStep>
                        </WizardSteps>
                        <StartNavigationTemplate><asp:Button ID="btnNext" runat="server" Text="Server Service" CommandName="MoveNext" /></StartNavigationTemplate>
                        <FinishNavigationTemplate><asp:Button ID="btnPrevious" runat="server" Text="Local Service" CommandName="MovePrevious" /></FinishNavigationTemplate>
                    </asp:Wizard>
                    <asp:Timer ID="Timer1" runat="server" Interval="10000" OnTick="Timer1_Tick" />
                </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
