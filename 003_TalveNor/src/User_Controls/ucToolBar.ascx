<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucToolBar.ascx.cs" Inherits="TalveNor.User_Controls.ucToolBar" %>
<div class="toolbar">
    <asp:Panel ID="pnlNavigation" runat="server" Visible="false" CssClass="toolbar_navigation">
        <asp:LinkButton ID="btnFirst" runat="server" ToolTip="First" OnClick="btnFirst_Click">First</asp:LinkButton>
        <asp:LinkButton ID="btnPrevious" runat="server" ToolTip="Previous" OnClick="btnPrevious_Click">Previous</asp:LinkButton>
        <asp:LinkButton ID="btnNext" runat="server" ToolTip="Next" OnClick="btnNext_Click">Next</asp:LinkButton>
        <asp:LinkButton ID="btnLast" runat="server" ToolTip="Last" OnClick="btnLast_Click">Last</asp:LinkButton>
    </asp:Panel>
    <asp:LinkButton ID="btnAdd" runat="server" ToolTip="Add" OnClick="btnAdd_Click">Add</asp:LinkButton>
    <asp:LinkButton ID="btnEdit" runat="server" ToolTip="Edit" OnClick="btnEdit_Click">Edit</asp:LinkButton>
    <asp:LinkButton ID="btnSave" runat="server" ToolTip="Save" OnClick="btnSave_Click">Save</asp:LinkButton>
    <asp:LinkButton ID="btnSaveAs" runat="server" ToolTip="Save As" OnClick="btnSaveAs_Click">Save As</asp:LinkButton>
    <asp:LinkButton ID="btnDelete" runat="server" ToolTip="Delete" OnClick="btnDelete_Click" OnClientClick="return confirm('DELETE THE SELECTED RECORDS?');">Delete</asp:LinkButton>
    <asp:LinkButton ID="btnPrint" runat="server" ToolTip="Print" OnClick="btnPrint_Click">Print</asp:LinkButton>
</div>
