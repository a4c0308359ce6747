<%@ WebService Language="VB" CodeBehind="WMI.asmx.vb" Class="SysAdminWE.Web.WMI" %>
