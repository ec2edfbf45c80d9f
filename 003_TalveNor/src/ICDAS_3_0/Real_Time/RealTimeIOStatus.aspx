<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="RealTimeIOStatus.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Real_Time.RealTimeIOStatus" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <asp:UpdatePanel ID="upnlwzRealTimeIOStatus" runat="server">
        <ContentTemplate>
            <asp:HiddenField ID="hdnEquipTypeGroup" runat="server" />
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:DropDownList ID="ddlEquipment" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlEquipment_SelectedIndexChanged" />
            <asp:UpdatePanel ID="upnlIOStatus" runat="server">
                <ContentTemplate>
                    <asp:Timer ID="tmrIOStatus" runat="server" Interval="30000" OnTick="tmr_Tick" />
                    <div id="dvImg" runat="server" visible="false"><img id="ImgWait" runat="server" src="~/Images/loading.gif" alt="Please wait" /></div>
                    <div id="dvNoIOdataAvailable" runat="server" visible="false">NO IO DATA AVAILABLE</div>
                    <div id="dvInputStatus" runat="server" visible="false">
                        <h4>Input Status</h4>
                        <asp:DataList ID="dlInputStatus" runat="server" RepeatColumns="4" OnItemDataBound="dlInputStatus_ItemDataBound">
                            <ItemTemplate>
                                <table><tr>
                                    <td><%# HttpUtility.HtmlEncode(Eval("IOStatusId")) %></td>
                                    <td id="tdInputValue" runat="server"><asp:Label ID="lblInputValue" runat="server" Text='<%# Eval("LastIOValue") %>' /></td>
                                </tr></table>
                            </ItemTemplate>
                        </asp:DataList>
                    </div>
                    <div id="dvOuputStatus" runat="server" visible="false">
                        <h4>Output Status</h4>
                        <asp:DataList ID="dlOutputList" runat="server" RepeatColumns="4" OnItemDataBound="dlOutputList_ItemDataBound">
                            <ItemTemplate>
                                <table><tr>
                                    <td><%# HttpUtility.HtmlEncode(Eval("IOStatusId")) %></td>
                                    <td id="tdOutputValue" runat="server"><asp:Label ID="lblOutputValue" runat="server" Text='<%# Eval("LastIOValue") %>' /></td>
                                </tr></table>
                            </ItemTemplate>
                        </asp:DataList>
                    </div>
                    <div id="dvRealTimeValue" runat="server" visible="false">
                        <table id="tblRealTime" runat="server" class="table">
                            <tr id="ChannelRow" runat="server"><td></td></tr>
                            <tr id="trTemperature" runat="server"><td id="tdTemperature" runat="server"><asp:Label ID="lblTemperature" runat="server" /></td></tr>
                            <tr id="trRealTimeTemp" runat="server"><td></td></tr>
                            <tr id="trHumidity" runat="server"><td id="tdHumdity" runat="server"><asp:Label ID="lblHumidity" runat="server" /></td></tr>
                            <tr id="trRealTimeHumid" runat="server"><td></td></tr>
                            <tr id="trThaw" runat="server">
                                <td>SET VALUE <asp:Label ID="lblSetValue" runat="server" /></td>
                                <td>SOAK TIME <asp:Label ID="lblSoakTime" runat="server" /></td>
                                <td>ELAPSED SOAK TIME <asp:Label ID="lblElaspsedSoakTime" runat="server" /></td>
                            </tr>
                            <tr id="trPhotoStability" runat="server">
                                <td>SET LUX <asp:Label ID="lblSetLux" runat="server" /></td>
                                <td>REAL LUX <asp:Label ID="lblRealLux" runat="server" /></td>
                                <td>SET UV <asp:Label ID="lblSetUV" runat="server" /></td>
                                <td>REAL UV <asp:Label ID="lblRealUV" runat="server" /></td>
                            </tr>
                            <tr id="trSCH" runat="server">
                                <td>SET SPEED <asp:Label ID="lblSetSpeed" runat="server" /></td>
                                <td>MEASURED SPEED <asp:Label ID="lblMeasuredSpeed" runat="server" /></td>
                                <td>SET TIME <asp:Label ID="lblSetTime" runat="server" /></td>
                                <td>ELAPSED TIME <asp:Label ID="lblElapsedTime" runat="server" /></td>
                                <td>STATUS <asp:Label ID="lblShakerStatus" runat="server" /></td>
                            </tr>
                            <tr id="trCycle" runat="server">
                                <td>RUN <asp:Label ID="lblCycleStatus" runat="server" /></td>
                                <td>SP <asp:Label ID="lblCycleRun" runat="server" /></td>
                            </tr>
                        </table>
                    </div>
                </ContentTemplate>
            </asp:UpdatePanel>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
