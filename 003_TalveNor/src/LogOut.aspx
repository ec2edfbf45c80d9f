<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="LogOut.aspx.cs" Inherits="TalveNor.LogOut" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
</head>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
