<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="DoorAccessUsers.aspx.cs" Inherits="TalveNor.WELRANO_3_0.Configuration.DoorAccessUsers" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzDoorAccessUsers"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzDoorAccessUsers" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnEquipmentId" runat="server" />
            <asp:HiddenField ID="hdnBannerText" runat="server" />
            <asp:HiddenField ID="hdnUsernameDisplay" runat="server" />
            <asp:HiddenField ID="hdnBiometricIPAddress" runat="server" />
            <asp:HiddenField ID="hdnOldAccessUserCode" runat="server" />
            <asp:HiddenField ID="hdnOldAccessUserName" runat="server" />
            <asp:HiddenField ID="hdnNewAccessUserCode" runat="server" />
            <asp:HiddenField ID="hdnNewAccessUserName" runat="server" />
            <asp:HiddenField ID="hdnUpdatedUsers" runat="server" />
            <asp:HiddenField ID="hdnUpdatedCardNo" runat="server" />
            <asp:HiddenField ID="hdnBranchId" runat="server" />
            <asp:HiddenField ID="hdnOldSelectedUsers" runat="server" Value="0" />
            <asp:HiddenField ID="hdnDoorAccess" runat="server" />
            <asp:HiddenField ID="hdncomments" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Door Access Users</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <div id="dvControl" runat="server"><uc:ucSearchGrid ID="ucSearchGrid" runat="server" /></div>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtEquipmentName" runat="server" ReadOnly="true" placeholder="Equipment Name" />
                        <asp:TextBox ID="txtStatus" runat="server" ReadOnly="true" placeholder="Status" />
                        <asp:TextBox ID="txtEquipmentId" runat="server" ReadOnly="true" placeholder="IP Address" />
                        <asp:TextBox ID="txtLoginInterval" runat="server" ReadOnly="true" placeholder="Log Interval" />
                        <asp:TextBox ID="txtEquipmentType" runat="server" ReadOnly="true" placeholder="Equipment Type" />
                        <asp:TextBox ID="txtDoorAccessType" runat="server" ReadOnly="true" placeholder="Door Access" />
                        <%-- A PLC door: 25 user names. --%>
                        <div id="divForPLC" runat="server" visible="false">
                            <table id="tblHeader0" runat="server"><tr><th>PLC Door Access Users</th></tr></table>
                            <div id="dvScroll" runat="server">
                                <asp:GridView ID="grdPLC" runat="server" AutoGenerateColumns="false">
                                    <Columns>
                                        <asp:BoundField DataField="RowNumber" HeaderText="No." />
                                        <asp:TemplateField HeaderText="User"><ItemTemplate><asp:TextBox ID="txtPLCDoorAccessUsers" runat="server" MaxLength="20" Text='<%# Eval("DoorAccessUsers") %>' /></ItemTemplate></asp:TemplateField>
                                    </Columns>
                                </asp:GridView>
                            </div>
                        </div>
                        <%-- A biometric door: its terminal's banner, user-name display and users with their card numbers. --%>
                        <div id="divForBiometric" runat="server" visible="false">
                            <asp:TextBox ID="txtBioMetricBannerText" runat="server" MaxLength="50" placeholder="Banner Text" />
                            <asp:RadioButtonList ID="rdbDoorAccess" runat="server" RepeatDirection="Horizontal"><asp:ListItem Value="1">Show User Name</asp:ListItem><asp:ListItem Value="0">Hide User Name</asp:ListItem></asp:RadioButtonList>
                            <asp:TextBox ID="txtBioIPAddress" runat="server" MaxLength="50" placeholder="Terminal IP Address" />
                            <asp:DropDownList ID="ddlBioMetricUsers" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlBioUsers_SelectedIndexChanged"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem></asp:DropDownList>
                            <table id="Table1" runat="server"><tr><th>Biometric Door Access Users</th></tr></table>
                            <div id="dvBioMetric" runat="server">
                                <asp:GridView ID="grdBioMetric" runat="server" AutoGenerateColumns="false" OnRowCommand="grdBioMetric_RowCommand" OnRowDataBound="grdBioMetric_RowDataBound">
                                    <Columns>
                                        <asp:BoundField DataField="RowNumber" HeaderText="No." />
                                        <asp:TemplateField HeaderText="User"><ItemTemplate><asp:TextBox ID="txtBioDoorAccessUsers" runat="server" MaxLength="20" Text='<%# Eval("DoorAccessUsers") %>' /></ItemTemplate></asp:TemplateField>
                                        <asp:TemplateField HeaderText="Card No."><ItemTemplate><asp:TextBox ID="txtBioAccessCardNo" runat="server" MaxLength="20" Text='<%# Eval("AccessCardNo") %>' /></ItemTemplate></asp:TemplateField>
                                    </Columns>
                                </asp:GridView>
                            </div>
                        </div>
                        <asp:TextBox ID="txtUsername" runat="server" ReadOnly="true" placeholder="Login Name" />
                        <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" MaxLength="100" placeholder="Password" />
                        <textarea id="txtComments" runat="server" rows="3" maxlength="250" placeholder="Comments"></textarea>
                        <asp:Button ID="btnSave" runat="server" Text="Save" OnClick="btnSave_Click" Visible="false" />
                    </asp:WizardStep>
                </WizardSteps>
                <StepNavigationTemplate>
                    <asp:Button ID="btnStepPrevious" runat="server" CommandName="MovePrevious" Text="Previous" />
                </StepNavigationTemplate>
            </asp:Wizard>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
