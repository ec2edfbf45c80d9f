<%@ Page Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="true" CodeBehind="RealTimeSummary.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Real_Time.RealTimeSummary" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <script type="text/javascript">
        // A card's pending-alarm icon (id ImgAlarm_<EquipmentMasterId>) opens the alarm log.
        function getDetails(strId) { window.location = 'AlarmLog'; }
    </script>
    <asp:UpdatePanel ID="upnlwzRealTimeSummary" runat="server">
        <ContentTemplate>
            <h3><asp:Label ID="lblFormTitle" runat="server" /></h3>
            <asp:Timer ID="tmr" runat="server" Interval="10000" OnTick="tmr_Tick" />
            <div id="dvGridview" runat="server" class="row"></div>
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
