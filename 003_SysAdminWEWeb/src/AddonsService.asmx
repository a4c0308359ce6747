<%@ WebService Language="VB" CodeBehind="AddonsService.asmx.vb" Class="SysAdminWE.Web.AddonsService" %>
