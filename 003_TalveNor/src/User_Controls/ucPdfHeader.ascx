<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="ucPdfHeader.ascx.cs" Inherits="TalveNor.User_Controls.ucPdfHeader" %>
<div class="pdf_header">
    <img id="Imglogo" runat="server" src="~/Images/Small_Logo.jpg" alt="" />
    <asp:Label ID="lblcompanyName" runat="server" />
    <asp:Label ID="lblHadderName" runat="server" />
</div>
