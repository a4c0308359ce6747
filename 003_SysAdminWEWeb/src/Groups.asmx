<%@ WebService Language="VB" CodeBehind="Groups.asmx.vb" Class="SysAdminWE.Web.GroupsService" %>
