<%@ WebService Language="C#" CodeBehind="EquipmentWebService.asmx.cs" Class="TalveNor.Web_Service.EquipmentWebService" %>
