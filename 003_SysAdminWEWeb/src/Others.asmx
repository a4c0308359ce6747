<%@ WebService Language="VB" CodeBehind="Others.asmx.vb" Class="SysAdminWE.Web.ComputersService" %>
