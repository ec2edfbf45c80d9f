<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucDisplayGrid.ascx.cs" Inherits="TalveNor.User_Controls.ucDisplayGrid" %>
<script type="text/javascript">
    // A row's double click (grdSearch_RowDataBound) posts its index through btnDblclickRow.
    function DblclickRow(intRowIndex) {
        document.getElementById('<%= hdnRowIndex.ClientID %>').value = intRowIndex;
        document.getElementById('<%= btnDblclickRow.ClientID %>').click();
    }
</script>
<div class="search_grid">
    <asp:HiddenField ID="hdnSearchDelete" runat="server" />
    <asp:HiddenField ID="hdnSearchQuery" runat="server" />
    <asp:HiddenField ID="hdnSearchColumns" runat="server" />
    <asp:HiddenField ID="hdnGridCheckCount" runat="server" Value="0" />
    <asp:HiddenField ID="hdnRecordIds" runat="server" />
    <asp:HiddenField ID="hdnDeleteRecordIds" runat="server" />
    <asp:HiddenField ID="hdnDeleteRecordCol" runat="server" Value="1" />
    <asp:HiddenField ID="hdnRowIndex" runat="server" />
    <asp:HiddenField ID="hdnPageIndex" runat="server" Value="1" />
    <asp:HiddenField ID="hdnTotalRecords" runat="server" Value="0" />
    <asp:Button ID="btnDblclickRow" runat="server" CssClass="hidden" OnClick="btnDblclickRow_Click" />
    <%-- Column 0 holds the check boxes, 1 to 15 the search's columns Col1..Col15, 16 a spare one (FormatGrid formats 17). --%>
    <asp:GridView ID="grdSearch" runat="server" AutoGenerateColumns="false" PageSize="10" OnRowDataBound="grdSearch_RowDataBound">
        <Columns>
            <asp:TemplateField>
                <ItemTemplate>
                    <asp:CheckBox ID="chkRecordId" runat="server" AutoPostBack="true" OnCheckedChanged="chkRecordId_CheckedChanged" />
                </ItemTemplate>
            </asp:TemplateField>
            <asp:BoundField DataField="Col1" />
            <asp:BoundField DataField="Col2" />
            <asp:BoundField DataField="Col3" />
            <asp:BoundField DataField="Col4" />
            <asp:BoundField DataField="Col5" />
            <asp:BoundField DataField="Col6" />
            <asp:BoundField DataField="Col7" />
            <asp:BoundField DataField="Col8" />
            <asp:BoundField DataField="Col9" />
            <asp:BoundField DataField="Col10" />
            <asp:BoundField DataField="Col11" />
            <asp:BoundField DataField="Col12" />
            <asp:BoundField DataField="Col13" />
            <asp:BoundField DataField="Col14" />
            <asp:BoundField DataField="Col15" />
            <asp:TemplateField />
        </Columns>
    </asp:GridView>
</div>
