<%@ WebService Language="VB" CodeBehind="Containers.asmx.vb" Class="SysAdminWE.Web.ContainersService" %>
