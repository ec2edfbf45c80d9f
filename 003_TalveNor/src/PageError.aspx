<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="PageError.aspx.cs" Inherits="TalveNor.PageError" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
</head>
<body>
    <form id="form1" runat="server">
        <h1>AN ERROR OCCURRED</h1>
        <p>PLEASE TRY AGAIN, OR CONTACT THE ADMINISTRATOR. <a href="Main">Home</a></p>
    </form>
</body>
</html>
