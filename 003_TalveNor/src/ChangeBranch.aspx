<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="ChangeBranch.aspx.cs" Inherits="TalveNor.ChangeBranch" %>
<!DOCTYPE html>
<html>
<head>
    <title>ICDAS 3.0</title>
</head>
<body></body>
</html>
