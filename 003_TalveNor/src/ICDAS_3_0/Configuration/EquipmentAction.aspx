<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="EquipmentAction.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Configuration.EquipmentAction" %>
<%@ Register Src="~/User_Controls/ucUserValidation.ascx" TagPrefix="uc" TagName="ucUserValidation" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzEmailAction"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzEmailAction" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnComments" runat="server" />
            <asp:HiddenField ID="div_position" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <%-- 0: the active equipment, to deactivate; 1: the equipment not active, to activate. --%>
            <asp:RadioButtonList ID="rdBtn" runat="server" RepeatDirection="Horizontal" AutoPostBack="true" OnSelectedIndexChanged="rdBtn_SelectedIndexChanged"><asp:ListItem Value="0" Selected="True">Active</asp:ListItem><asp:ListItem Value="1">Not Active</asp:ListItem></asp:RadioButtonList>
            <table id="tblHeader0" runat="server"><tr><th><asp:CheckBox ID="chkAll" runat="server" /> Equipment</th></tr></table>
            <div id="dvNodata" runat="server" visible="false">NO DATA AVAILABLE</div>
            <div id="dvScroll" runat="server">
                <asp:GridView ID="grdEquipmentAction" runat="server" AutoGenerateColumns="false">
                    <Columns>
                        <asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkRecordId" runat="server" AutoPostBack="true" OnCheckedChanged="chkRecordId_CheckedChanged" /></ItemTemplate></asp:TemplateField>
                        <asp:BoundField DataField="EquipmentMasterId" HeaderText="Id" />
                        <asp:BoundField DataField="EquipmentName" HeaderText="Equipment Name" />
                        <asp:BoundField DataField="EquipmentId" HeaderText="IP Address" />
                        <asp:BoundField DataField="EquipmentStatusName" HeaderText="Status" />
                    </Columns>
                </asp:GridView>
            </div>
            <asp:TextBox ID="txtEquipmentIds" runat="server" CssClass="hidden" />
            <uc:ucUserValidation ID="ucUserValidation" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
