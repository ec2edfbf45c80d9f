<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="RealTimeDisplay.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Real_Time.RealTimeDisplay" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        // Registered after each selection: the chart in LitLine draws itself from its data.
        function GetChart() { }
    </script>
    <asp:UpdatePanel ID="upnlwzRealTimeDisplay" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnEquipmentMasterId" runat="server" />
            <asp:HiddenField ID="hdnEquipTypeGroup" runat="server" />
            <asp:HiddenField ID="hdnMaxY" runat="server" />
            <asp:HiddenField ID="hdnMinY" runat="server" />
            <asp:HiddenField ID="hdnActiveChannel" runat="server" />
            <asp:HiddenField ID="hdnParameterColorCode" runat="server" />
            <asp:HiddenField ID="hdnParameterType" runat="server" />
            <asp:HiddenField ID="hdnVersion" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:Timer ID="tmrRealTimeDisplay" runat="server" Interval="3000" OnTick="tmrRealTimeDisplay_Tick" />
            <asp:Timer ID="tmrRealTimeValues" runat="server" Interval="10000" OnTick="tmrRealTimeValues_Tick" />
            <asp:DropDownList ID="ddlEquipment" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlEquipment_SelectedIndexChanged" />
            <table id="tblRealTime" runat="server" class="table">
                <tr id="ChannelRow" runat="server">
                    <td></td>
                    <td id="cr0" runat="server">CH-1</td><td id="cr1" runat="server">CH-2</td><td id="cr2" runat="server">CH-3</td>
                    <td id="cr3" runat="server">CH-4</td><td id="cr4" runat="server">CH-5</td><td id="cr5" runat="server">CH-6</td>
                    <td id="cr6" runat="server">CH-7</td><td id="cr7" runat="server">CH-8</td><td id="cr8" runat="server">CH-9</td>
                    <td id="cr9" runat="server">CH-10</td>
                </tr>
                <tr id="trTemperature" runat="server">
                    <td id="TempHeader" runat="server"></td>
                    <td id="temp0" runat="server"></td><td id="temp1" runat="server"></td><td id="temp2" runat="server"></td>
                    <td id="temp3" runat="server"></td><td id="temp4" runat="server"></td><td id="temp5" runat="server"></td>
                    <td id="temp6" runat="server"></td><td id="temp7" runat="server"></td><td id="temp8" runat="server"></td>
                    <td id="temp9" runat="server"></td>
                </tr>
                <tr id="trHumidity" runat="server">
                    <td id="HumHeader" runat="server"></td>
                    <td id="humid0" runat="server"></td><td id="humid1" runat="server"></td><td id="humid2" runat="server"></td>
                    <td id="humid3" runat="server"></td><td id="humid4" runat="server"></td><td id="humid5" runat="server"></td>
                    <td id="humid6" runat="server"></td><td id="humid7" runat="server"></td><td id="humid8" runat="server"></td>
                    <td id="humid9" runat="server"></td>
                </tr>
            </table>
            <table id="tblSetting" runat="server" class="table">
                <tr id="trSettingParameter" runat="server">
                    <td></td>
                    <td id="tdST" runat="server">ST</td><td id="tdEST" runat="server">EST</td><td id="tdLLA" runat="server">LLA</td>
                    <td id="tdLA" runat="server">LA</td><td id="tdSV" runat="server">SV</td><td id="tdHA" runat="server">HA</td>
                    <td id="tdHHA" runat="server">HHA</td>
                </tr>
                <tr id="trTempSetting" runat="server">
                    <td>Temperature</td>
                    <td id="tdTempST" runat="server"></td><td id="tdTempEST" runat="server"></td><td id="tdTempLLA" runat="server"></td>
                    <td id="tdTempLA" runat="server"></td><td id="tdTempSV" runat="server"></td><td id="tdTempHA" runat="server"></td>
                    <td id="tdTempHHA" runat="server"></td>
                </tr>
                <tr id="trHumidSetting" runat="server">
                    <td>Humidity</td>
                    <td id="tdHumidST" runat="server"></td><td id="tdHumidEST" runat="server"></td><td id="tdHumidLLA" runat="server"></td>
                    <td id="tdHumidLA" runat="server"></td><td id="tdHumidSV" runat="server"></td><td id="tdHumidHA" runat="server"></td>
                    <td id="tdHumidHHA" runat="server"></td>
                </tr>
            </table>
            <div id="divRealtime" runat="server">
                <div id="tempMsg" runat="server">Loading the chart ...</div>
                <asp:Literal ID="LitLine" runat="server" />
            </div>
            <table id="tblUpperLower" runat="server">
                <tr>
                    <td id="tdPLL" runat="server">Primary lower limit</td>
                    <td id="tdtxtPLL" runat="server"><asp:TextBox ID="txtPLLValue" runat="server" /></td>
                    <td id="tdPUL" runat="server">Primary upper limit</td>
                    <td id="tdr0" runat="server"><asp:TextBox ID="txtPULValue" runat="server" /></td>
                    <td id="tdSLL" runat="server">Secondary lower limit</td>
                    <td id="tdtxtSLL" runat="server"><asp:TextBox ID="txtSLLValue" runat="server" /></td>
                    <td id="tdSUL" runat="server">Secondary upper limit</td>
                    <td id="tdtxtSUL" runat="server"><asp:TextBox ID="txtSULValue" runat="server" /></td>
                    <td id="tdr1" runat="server"><asp:Button ID="btnReplot" runat="server" Text="Replot" OnClick="btnReplot_Click" /></td>
                    <td id="tdr2" runat="server"></td>
                </tr>
            </table>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
