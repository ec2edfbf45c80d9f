<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="ReportBuilder.aspx.cs" Inherits="TalveNor.ICDAS_3_0.App_Reports.ReportBuilder" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="upnlwzReportBuilder"><ProgressTemplate>Please wait...</ProgressTemplate></asp:UpdateProgress>
    <asp:UpdatePanel ID="upnlwzReportBuilder" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnSelectedUserList" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <div class="row">Format <asp:DropDownList ID="ddlFormats" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlFormats_SelectedIndexChanged" /></div>
            <div class="row">From <asp:TextBox ID="txtFromDate" runat="server" /><ajaxToolkit:CalendarExtender ID="calFromDate" runat="server" TargetControlID="txtFromDate" Format="dd-MM-yyyy" />
                <asp:DropDownList ID="ddlFromHours" runat="server"><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem></asp:DropDownList>:<asp:DropDownList ID="ddlFromMins" runat="server"><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem><asp:ListItem>32</asp:ListItem><asp:ListItem>33</asp:ListItem><asp:ListItem>34</asp:ListItem><asp:ListItem>35</asp:ListItem><asp:ListItem>36</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>39</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>42</asp:ListItem><asp:ListItem>43</asp:ListItem><asp:ListItem>44</asp:ListItem><asp:ListItem>45</asp:ListItem><asp:ListItem>46</asp:ListItem><asp:ListItem>47</asp:ListItem><asp:ListItem>48</asp:ListItem><asp:ListItem>49</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>51</asp:ListItem><asp:ListItem>52</asp:ListItem><asp:ListItem>53</asp:ListItem><asp:ListItem>54</asp:ListItem><asp:ListItem>55</asp:ListItem><asp:ListItem>56</asp:ListItem><asp:ListItem>57</asp:ListItem><asp:ListItem>58</asp:ListItem><asp:ListItem>59</asp:ListItem></asp:DropDownList></div>
            <div class="row">To <asp:TextBox ID="txtTodate" runat="server" /><ajaxToolkit:CalendarExtender ID="calToDate" runat="server" TargetControlID="txtTodate" Format="dd-MM-yyyy" />
                <asp:DropDownList ID="ddlToHrs" runat="server"><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem Selected="True">23</asp:ListItem></asp:DropDownList>:<asp:DropDownList ID="ddlToMins" runat="server"><asp:ListItem>00</asp:ListItem><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem><asp:ListItem>32</asp:ListItem><asp:ListItem>33</asp:ListItem><asp:ListItem>34</asp:ListItem><asp:ListItem>35</asp:ListItem><asp:ListItem>36</asp:ListItem><asp:ListItem>37</asp:ListItem><asp:ListItem>38</asp:ListItem><asp:ListItem>39</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>41</asp:ListItem><asp:ListItem>42</asp:ListItem><asp:ListItem>43</asp:ListItem><asp:ListItem>44</asp:ListItem><asp:ListItem>45</asp:ListItem><asp:ListItem>46</asp:ListItem><asp:ListItem>47</asp:ListItem><asp:ListItem>48</asp:ListItem><asp:ListItem>49</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>51</asp:ListItem><asp:ListItem>52</asp:ListItem><asp:ListItem>53</asp:ListItem><asp:ListItem>54</asp:ListItem><asp:ListItem>55</asp:ListItem><asp:ListItem>56</asp:ListItem><asp:ListItem>57</asp:ListItem><asp:ListItem>58</asp:ListItem><asp:ListItem Selected="True">59</asp:ListItem></asp:DropDownList></div>
            <div id="divDepartment" runat="server" class="row">Department <asp:DropDownList ID="ddlDepartmentList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlDepartmentList_SelectedIndexChanged" /></div>
            <div id="dvParameterList" runat="server" class="row">
                <asp:CheckBox ID="cbxSelectParameterList" runat="server" Text="Select All" AutoPostBack="true" OnCheckedChanged="cbxSelectParameterList_CheckedChanged" />
                <asp:LinkButton ID="btnlstParameterListRefresh" runat="server" Text="Clear" OnClick="btnlstParameterListRefresh_Click" />
                <asp:CheckBoxList ID="lstParameterList" runat="server" />
            </div>
            <div id="dvEquipmentList" runat="server" class="row">
                <asp:CheckBox ID="cbxlstEquipmentList" runat="server" Text="Select All" AutoPostBack="true" OnCheckedChanged="cbxlstEquipmentList_CheckedChanged" />
                <asp:LinkButton ID="btnlstEquipmentList" runat="server" Text="Clear" OnClick="btnlstEquipmentList_Click" />
                <asp:CheckBoxList ID="lstEquipmentList" runat="server" />
            </div>
            <div id="divUserName" runat="server" class="row">User <asp:TextBox ID="txtUserName" runat="server" />
                <asp:LinkButton ID="lbtUserList" runat="server" Text="..." OnClick="lbtUserList_Click1" /></div>
            <div id="dvStatus" runat="server" class="row"><asp:RadioButtonList ID="rdbtnStatus" runat="server" RepeatDirection="Horizontal">
                <asp:ListItem Value="0" Selected="True">Reviewed</asp:ListItem><asp:ListItem Value="1">Approved</asp:ListItem></asp:RadioButtonList></div>
            <div id="dvdropdwnAlarmEvent" runat="server" class="row">Type <asp:DropDownList ID="ddlAlarmType" runat="server">
                <asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="A">Alarm</asp:ListItem><asp:ListItem Value="E">Event</asp:ListItem></asp:DropDownList></div>
            <asp:Panel ID="pnlEmail" runat="server">
                <asp:RadioButtonList ID="rdbtnEmailStatus" runat="server" RepeatDirection="Horizontal">
                    <asp:ListItem Value="-1" Selected="True">All</asp:ListItem><asp:ListItem Value="1">Sent</asp:ListItem><asp:ListItem Value="2">Failed</asp:ListItem></asp:RadioButtonList>
                <div id="dvEmailMsg" runat="server" class="row">Message <asp:TextBox ID="txtEmailMsg" runat="server" /></div>
                Subject <asp:TextBox ID="txtEmailSubject" runat="server" /> To <asp:TextBox ID="txtEmailAddress" runat="server" />
            </asp:Panel>
            <asp:Panel ID="pnlSMS" runat="server">
                <asp:RadioButtonList ID="rdbtnSMSStatus" runat="server" RepeatDirection="Horizontal">
                    <asp:ListItem Value="-1" Selected="True">All</asp:ListItem><asp:ListItem Value="1">Sent</asp:ListItem><asp:ListItem Value="2">Failed</asp:ListItem></asp:RadioButtonList>
                Message <asp:TextBox ID="txtSMSMsg" runat="server" />
            </asp:Panel>
            <asp:Panel ID="pnlOrderBy" runat="server">
                <asp:RadioButtonList ID="rdBtnOrderBy" runat="server" RepeatDirection="Horizontal">
                    <asp:ListItem Value="0" Selected="True">Ascending</asp:ListItem><asp:ListItem Value="1">Descending</asp:ListItem></asp:RadioButtonList>
            </asp:Panel>
            <asp:Button ID="btnPrint" runat="server" Text="Print" OnClick="btnPrint_Click" />
            <asp:LinkButton ID="lnkFake" runat="server" />
            <asp:Panel ID="pnlUserList" runat="server">
                <div id="UserList" runat="server"><div id="dvScroll" runat="server">
                    <asp:GridView ID="grdUserList" runat="server" AutoGenerateColumns="false" OnRowDataBound="grdUserList_RowDataBound">
                        <Columns>
                            <asp:TemplateField><ItemTemplate><asp:CheckBox ID="chkRecordId" runat="server" /></ItemTemplate></asp:TemplateField>
                            <asp:BoundField DataField="LoginName" HeaderText="Login Name" />
                            <asp:BoundField DataField="UserName" HeaderText="User Name" />
                        </Columns>
                    </asp:GridView>
                </div></div>
                <asp:Button ID="btnSave" runat="server" Text="Select" OnClick="btnSave_Click" />
                <button id="btnClose" runat="server" type="button">Close</button>
            </asp:Panel>
            <ajaxToolkit:ModalPopupExtender ID="modUserList" runat="server" TargetControlID="lnkFake" PopupControlID="pnlUserList" CancelControlID="btnClose" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
