<%@ WebHandler Language="C#" CodeBehind="DownloadFile.ashx.cs" Class="TalveNor.ICDAS_3_0.Administrator.DownloadFile" %>
