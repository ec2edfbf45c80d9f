<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="OnlineGraphData.aspx.cs" Inherits="TalveNor.ICDAS_3_0.Real_Time.OnlineGraphData" %>
<form id="form1" runat="server"></form>
