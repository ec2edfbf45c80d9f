<%@ Application Codebehind="Global.asax.cs" Inherits="TalveNor.Global" Language="C#" %>
