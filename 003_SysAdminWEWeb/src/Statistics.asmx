<%@ WebService Language="VB" CodeBehind="Statistics.asmx.vb" Class="SysAdminWE.Web.StatisticsService" %>
