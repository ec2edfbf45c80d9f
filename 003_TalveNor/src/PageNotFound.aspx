<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="PageNotFound.aspx.cs" Inherits="TalveNor.PageNotFound" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
</head>
<body>
    <form id="form1" runat="server">
        <h1>PAGE NOT FOUND</h1>
        <p>THE PAGE YOU ASKED FOR DOES NOT EXIST. <a href="Main">Home</a></p>
    </form>
</body>
</html>
