<%@ WebHandler Language="C#" CodeBehind="UploadFile.ashx.cs" Class="BrasaRen.UploadFile" %>
