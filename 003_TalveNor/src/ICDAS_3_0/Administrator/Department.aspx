<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="Department.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Administrator.Department" %>
<%@ Register Src="~/User_Controls/ucToolBar.ascx" TagPrefix="uc" TagName="ucToolBar" %>
<%@ Register Src="~/User_Controls/ucSearchGrid.ascx" TagPrefix="uc" TagName="ucSearchGrid" %>
<%@ Register Src="~/User_Controls/ucDropDown.ascx" TagPrefix="uc" TagName="ucDropDown" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzDepartment"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzDepartment" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnRecordId" runat="server" />
            <asp:HiddenField ID="hdnRecordIds" runat="server" />
            <asp:HiddenField ID="hdnRowIndex" runat="server" />
            <asp:HiddenField ID="hdnSelectTitle" runat="server" />
            <asp:HiddenField ID="hdnEmailTime" runat="server" />
            <asp:HiddenField ID="hdnEmailAddress" runat="server" />
            <asp:HiddenField ID="hdnEditRecordId" runat="server" />
            <asp:HiddenField ID="hdnSMSAddress" runat="server" />
            <asp:HiddenField ID="hdnMobileUserName" runat="server" />
            <asp:HiddenField ID="hdnSuperVisorEmailAddress" runat="server" />
            <asp:HiddenField ID="div_position" runat="server" />
            <asp:HiddenField ID="hdnNavigation" runat="server" />
            <asp:HiddenField ID="hdnGroupName" runat="server" />
            <asp:HiddenField ID="hdnApplicationSetupEmailSystem" runat="server" />
            <asp:HiddenField ID="hdnApplicationSetupSMSSystem" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <a id="aStep1" runat="server" class="selected">Search</a>
            <a id="aStep2" runat="server" class="disabled">Details</a>
            <a id="aStep3" runat="server" class="disabled">Alarm Events</a>
            <uc:ucToolBar ID="ucToolBar" runat="server" />
            <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged">
                <WizardSteps>
                    <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                        <uc:ucSearchGrid ID="ucSearchGrid" runat="server" />
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step1" runat="server" StepType="Step">
                        <asp:TextBox ID="txtDepartmentName" runat="server" MaxLength="100" placeholder="Department*" />
                        <uc:ucDropDown ID="ddlCommGroup" runat="server" />
                        <asp:TextBox ID="txtHeaderNote" runat="server" MaxLength="250" placeholder="Header Note" />
                        <asp:TextBox ID="txtFooterNote" runat="server" MaxLength="250" placeholder="Footer Note" />
                        <asp:Label ID="lblArchiveMonth" runat="server" Text="Archive (months)*" />
                        <asp:DropDownList ID="ddlArchiveMonth" runat="server"><asp:ListItem Value="0">Select</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>24</asp:ListItem></asp:DropDownList>
                        <asp:Panel ID="pnlEmailMain" runat="server">
                            <asp:Label ID="lblEmail" runat="server" Text="E-mail" />
                            <asp:RadioButtonList ID="optEmailStatus" runat="server" RepeatDirection="Horizontal" AutoPostBack="true" OnSelectedIndexChanged="optEmailStatus_SelectedIndexChanged"><asp:ListItem Value="0">Enable</asp:ListItem><asp:ListItem Value="1" Selected="True">Disable</asp:ListItem></asp:RadioButtonList>
                            <asp:Panel ID="PnlEmail" runat="server">
                            <asp:TextBox ID="txtEmailAlertDelay" runat="server" MaxLength="4" placeholder="Alert Delay (min)" />
                            <asp:Label ID="Label1" runat="server" Text="Alert E-mail Addresses" />
                            <asp:TextBox ID="txtAlertEmailAddress1" runat="server" MaxLength="100" placeholder="Alert E-mail 1" />
                            <asp:TextBox ID="txtAlertEmailAddress2" runat="server" MaxLength="100" placeholder="Alert E-mail 2" />
                            <asp:TextBox ID="txtAlertEmailAddress3" runat="server" MaxLength="100" placeholder="Alert E-mail 3" />
                            <asp:TextBox ID="txtAlertEmailAddress4" runat="server" MaxLength="100" placeholder="Alert E-mail 4" />
                            <asp:TextBox ID="txtAlertEmailAddress5" runat="server" MaxLength="100" placeholder="Alert E-mail 5" />
                            <label>E-mail Time</label><asp:DropDownList ID="ddlEmailHours" runat="server"><asp:ListItem Value="-1">--</asp:ListItem><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddlEmailMins" runat="server"><asp:ListItem Value="-1">--</asp:ListItem><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem><asp:ListItem>32</asp:ListItem><asp:ListItem>33</asp:ListItem><asp:ListItem>34</asp:ListItem><asp:ListItem>35</asp:ListItem><asp:ListItem>36</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>39</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>42</asp:ListItem><asp:ListItem>43</asp:ListItem><asp:ListItem>44</asp:ListItem><asp:ListItem>45</asp:ListItem><asp:ListItem>46</asp:ListItem><asp:ListItem>47</asp:ListItem><asp:ListItem>48</asp:ListItem><asp:ListItem>49</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>51</asp:ListItem><asp:ListItem>52</asp:ListItem><asp:ListItem>53</asp:ListItem><asp:ListItem>54</asp:ListItem><asp:ListItem>55</asp:ListItem><asp:ListItem>56</asp:ListItem><asp:ListItem>57</asp:ListItem><asp:ListItem>58</asp:ListItem><asp:ListItem>59</asp:ListItem></asp:DropDownList>
                            <asp:TextBox ID="txtSupervisorEmailAdd1" runat="server" MaxLength="100" placeholder="Supervisor E-mail 1" />
                            <asp:TextBox ID="txtSupervisorEmailAdd2" runat="server" MaxLength="100" placeholder="Supervisor E-mail 2" />
                            </asp:Panel>
                        </asp:Panel>
                        <asp:Panel ID="pnlSMSMain" runat="server">
                            <asp:Label ID="lblsms" runat="server" Text="SMS" />
                            <asp:RadioButtonList ID="optSMSSystem" runat="server" RepeatDirection="Horizontal" AutoPostBack="true" OnSelectedIndexChanged="optSMSSystem_SelectedIndexChanged"><asp:ListItem Value="0">Enable</asp:ListItem><asp:ListItem Value="1" Selected="True">Disable</asp:ListItem></asp:RadioButtonList>
                            <asp:Panel ID="PnlSMS" runat="server">
                            <asp:TextBox ID="txtSMSAlertDelay" runat="server" MaxLength="4" placeholder="Alert Delay (min)" />
                            <asp:Label ID="Label2" runat="server" Text="Mobile Numbers" />
                            <asp:TextBox ID="txtMobileUserName1" runat="server" MaxLength="100" placeholder="User 1" /><asp:TextBox ID="txtMobileNo1" runat="server" MaxLength="20" placeholder="+Mobile 1" /><ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender1" runat="server" TargetControlID="txtMobileNo1" FilterType="Numbers, Custom" ValidChars="+" />
                            <asp:TextBox ID="txtMobileUserName2" runat="server" MaxLength="100" placeholder="User 2" /><asp:TextBox ID="txtMobileNo2" runat="server" MaxLength="20" placeholder="+Mobile 2" /><ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender2" runat="server" TargetControlID="txtMobileNo2" FilterType="Numbers, Custom" ValidChars="+" />
                            <asp:TextBox ID="txtMobileUserName3" runat="server" MaxLength="100" placeholder="User 3" /><asp:TextBox ID="txtMobileNo3" runat="server" MaxLength="20" placeholder="+Mobile 3" /><ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender3" runat="server" TargetControlID="txtMobileNo3" FilterType="Numbers, Custom" ValidChars="+" />
                            <asp:TextBox ID="txtMobileUserName4" runat="server" MaxLength="100" placeholder="User 4" /><asp:TextBox ID="txtMobileNo4" runat="server" MaxLength="20" placeholder="+Mobile 4" /><ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender4" runat="server" TargetControlID="txtMobileNo4" FilterType="Numbers, Custom" ValidChars="+" />
                            <asp:TextBox ID="txtMobileUserName5" runat="server" MaxLength="100" placeholder="User 5" /><asp:TextBox ID="txtMobileNo5" runat="server" MaxLength="20" placeholder="+Mobile 5" /><ajaxToolkit:FilteredTextBoxExtender ID="FilteredTextBoxExtender5" runat="server" TargetControlID="txtMobileNo5" FilterType="Numbers, Custom" ValidChars="+" />
                            </asp:Panel>
                        </asp:Panel>
                    </asp:WizardStep>
                    <asp:WizardStep ID="Step2" runat="server" StepType="Step">
                        <asp:TextBox ID="txtName1" runat="server" ReadOnly="true" />
                        <asp:TextBox ID="txtCommGroup1" runat="server" ReadOnly="true" />
                        <table id="Table1" runat="server"><tr><th>Alarm Events</th></tr></table>
                        <div id="dvScroll" runat="server">
                            <asp:GridView ID="grdAlarmEvent" runat="server" AutoGenerateColumns="false">
                                <Columns>
                                    <asp:BoundField DataField="AlarmEventId" HeaderText="Id" />
                                    <asp:BoundField DataField="CompanyId" HeaderText="Department" />
                                    <asp:BoundField DataField="AlarmCodeLookUpId" HeaderText="Code Id" />
                                    <asp:BoundField DataField="EquipmentType" HeaderText="Type" />
                                    <asp:BoundField DataField="AlarmDescription" HeaderText="Alarm / Event" />
                                    <asp:TemplateField HeaderText="Select"><ItemTemplate><asp:CheckBox ID="chkAlarmEventId" runat="server" Checked='<%# Convert.ToInt64(Eval("AlarmEventId")) > 0 %>' /></ItemTemplate></asp:TemplateField>
                                    <asp:TemplateField HeaderText="Alarm Type"><ItemTemplate><asp:DropDownList ID="AlarmType" runat="server" SelectedValue='<%# Eval("AlarmType") %>'><asp:ListItem Value="A">Alarm</asp:ListItem><asp:ListItem Value="E">Event</asp:ListItem></asp:DropDownList></ItemTemplate></asp:TemplateField>
                                </Columns>
                            </asp:GridView>
                        </div>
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
