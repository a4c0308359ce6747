<%@ WebService Language="VB" CodeBehind="Users.asmx.vb" Class="SysAdminWE.Web.UsersService" %>
