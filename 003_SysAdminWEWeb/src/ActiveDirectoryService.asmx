<%@ WebService Language="VB" CodeBehind="ActiveDirectoryService.asmx.vb" Class="SysAdminWE.Web.ActiveDirectoryService" %>
