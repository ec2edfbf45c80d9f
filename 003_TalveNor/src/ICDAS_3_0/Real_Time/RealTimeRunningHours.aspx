<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="RealTimeRunningHours.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Real_Time.RealTimeRunningHours" %>
<%@ Register Src="~/User_Controls/ucUserValidation.ascx" TagPrefix="uc" TagName="ucUserValidation" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzRealTimeRunningHours" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnEquipmentId" runat="server" />
            <asp:HiddenField ID="hdnCompanyCode" runat="server" />
            <asp:HiddenField ID="hdnResetParameterName" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnHoursId" runat="server" />
            <asp:HiddenField ID="hdnBranchId" runat="server" />
            <asp:HiddenField ID="hdnCompanyId" runat="server" />
            <asp:HiddenField ID="hdnCancelRecordId" runat="server" />
            <asp:HiddenField ID="hdnComments" runat="server" />
            <asp:HiddenField ID="hdnEquipmentMasterWriteId" runat="server" />
            <asp:HiddenField ID="hdnParameterNo" runat="server" />
            <asp:HiddenField ID="hdnParameterType" runat="server" />
            <asp:HiddenField ID="hdnParameterLabel" runat="server" />
            <asp:HiddenField ID="hdnParameterValue" runat="server" />
            <asp:HiddenField ID="hdnParameterStatus" runat="server" />
            <asp:HiddenField ID="hdnParameterCode" runat="server" />
            <asp:HiddenField ID="hdnchkHoursId" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <ul class="wizard_steps">
                <li><a id="aStep1" runat="server">Running Hours</a></li>
                <li><a id="aStep2" runat="server">Reset Requests</a></li>
            </ul>
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server">
                        <asp:DropDownList ID="ddlEquipmentList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlEquipmentList_SelectedIndexChanged" />
                        <asp:Timer ID="tmrRunningHours" runat="server" Interval="10000" Enabled="false" OnTick="tmrRunningHours_Tick" />
                        <div id="dvInputStatus" runat="server">
                            <h4 id="headDataAvailable" runat="server">Running Hours</h4>
                            <h4 id="headNoData" runat="server" visible="false">NO DATA AVAILABLE</h4>
                            <asp:GridView ID="dtlstRunningHours" runat="server" AutoGenerateColumns="false" OnRowDataBound="dtlstRunningHours_RowDataBound">
                                <Columns>
                                    <asp:TemplateField HeaderText="Reset">
                                        <ItemTemplate>
                                            <asp:CheckBox ID="chkReset" runat="server" AutoPostBack="true" OnCheckedChanged="chkReset_CheckedChanged" />
                                            <asp:Label ID="lblHoursId" runat="server" CssClass="hidden" Text='<%# Eval("EquipmentComponentRunningHoursId") %>' />
                                        </ItemTemplate>
                                    </asp:TemplateField>
                                    <asp:BoundField DataField="EquipmentComponentRunningHoursId" HeaderText="Id" />
                                    <asp:BoundField DataField="ComponentRunningHoursId" HeaderText="Component" />
                                    <asp:TemplateField HeaderText="Name">
                                        <ItemTemplate><asp:Label ID="lblInputName" runat="server" Text='<%# Eval("Name") %>' /></ItemTemplate>
                                    </asp:TemplateField>
                                    <asp:TemplateField HeaderText="Status">
                                        <ItemTemplate><asp:Label ID="lblValue" runat="server" Text='<%# Eval("Value") %>' /></ItemTemplate>
                                    </asp:TemplateField>
                                    <asp:TemplateField HeaderText="Set Hours">
                                        <ItemTemplate><asp:Label ID="lblSetRunHours" runat="server" Text='<%# Eval("SetRunHours") %>' /></ItemTemplate>
                                    </asp:TemplateField>
                                    <asp:TemplateField HeaderText="Running Hours">
                                        <ItemTemplate><asp:Label ID="lblRunHours" runat="server" Text='<%# Eval("RunHours") %>' /></ItemTemplate>
                                    </asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
                        <asp:TextBox ID="txtRunningHoursIds" runat="server" CssClass="hidden" />
                        <uc:ucUserValidation ID="ucUserValidation" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server">
                        <table id="tblHeader0" runat="server"><tr><td>Reset requests</td></tr></table>
                        <div id="AdjResultsDiv" runat="server">
                            <asp:GridView ID="grdWriteEvents" runat="server" AutoGenerateColumns="false">
                                <Columns>
                                    <asp:TemplateField HeaderText="Cancel">
                                        <ItemTemplate><asp:CheckBox ID="chkCancel" runat="server" /></ItemTemplate>
                                    </asp:TemplateField>
                                    <asp:BoundField DataField="EquipmentName" HeaderText="Equipment" />
                                    <asp:BoundField DataField="SettingParameterLabel" HeaderText="Component" />
                                    <asp:BoundField DataField="SettingParameterType" HeaderText="Request" />
                                    <asp:BoundField DataField="LogDatetime" HeaderText="Date Time" />
                                    <asp:BoundField DataField="Status" HeaderText="Status" />
                                </Columns>
                            </asp:GridView>
                        </div>
                        <asp:Button ID="btnCancel" runat="server" Text="Cancel Request" OnClick="btnCancel_Click" />
                        <asp:Button ID="btnRefresh" runat="server" Text="Refresh" OnClick="btnRefresh_Click" />
                    </asp:WizardStep>
                </WizardSteps>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
