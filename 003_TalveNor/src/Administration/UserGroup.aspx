<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="UserGroup.aspx.cs" Inherits="TalveNor.Administration.UserGroup" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzUserGroup" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnEditRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="div_position" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">User Group</a>
            <a id="aStep3" runat="server" class="disabled">Rights</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtGroupName" runat="server" MaxLength="100" placeholder="User Group" />
                        <asp:TextBox ID="txtUserGroupDetails" runat="server" MaxLength="255" placeholder="Details" />
                        <asp:RadioButtonList ID="optRecordStatus" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:RadioButtonList>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step2" runat="server" StepType="Step">
                        <asp:TextBox ID="txtGroupNameDisplay" runat="server" ReadOnly="true" />
                        <asp:CheckBox ID="chkAll" runat="server" Text="All" />
                        <div id="dvScroll" runat="server">
                            <asp:GridView ID="grdProjectMenu" runat="server" AutoGenerateColumns="false" OnRowDataBound="grdProjectMenu_RowDataBound">
                                <Columns>
                                    <asp:BoundField DataField="AccessId" HeaderText="AccessId" ItemStyle-CssClass="d-none" HeaderStyle-CssClass="d-none" />
                                    <asp:BoundField DataField="MenuCode" HeaderText="MenuCode" ItemStyle-CssClass="d-none" HeaderStyle-CssClass="d-none" />
                                    <asp:BoundField DataField="MenuGroup" HeaderText="MenuGroup" ItemStyle-CssClass="d-none" HeaderStyle-CssClass="d-none" />
                                    <asp:BoundField DataField="MenuLevelType" HeaderText="MenuLevelType" ItemStyle-CssClass="d-none" HeaderStyle-CssClass="d-none" />
                                    <asp:TemplateField HeaderText="Menu"><ItemTemplate><asp:Label ID="lblMenuName" runat="server" Text='<%# Eval("MenuName") %>' /><asp:Label ID="lblModifed" runat="server" Text="N" CssClass="d-none" /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="View"><ItemTemplate><asp:CheckBox ID="chkViewAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("ViewAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Add"><ItemTemplate><asp:CheckBox ID="chkAddAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("AddAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Edit"><ItemTemplate><asp:CheckBox ID="chkEditAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("EditAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Save"><ItemTemplate><asp:CheckBox ID="chkSaveAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("SaveAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Delete"><ItemTemplate><asp:CheckBox ID="chkDeleteAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("DeleteAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Print"><ItemTemplate><asp:CheckBox ID="chkPrintAccess" runat="server" AutoPostBack="true" OnCheckedChanged="chkAccess_CheckedChanged" Checked='<%# Convert.ToBoolean(Eval("PrintAccess")) %>' /></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
                        <asp:Label ID="lblTextMsg" runat="server" />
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
