Imports SysAdmin.WMI
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
''' <summary>
''' Publishes per-category statistics. Each method serves its list from Context.Cache and fills the
''' cache from the Statistics class on a miss.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class StatisticsService
    Inherits System.Web.Services.WebService

    <WebMethod()> Public Function GetComputersStatistics() As List(Of StatisticItem)
        Dim StatisticsItem As New List(Of StatisticItem)
        ' Each category uses one fixed key. The first call fills the entry, and every later call
        ' returns that same cached list until the entry leaves the cache.
        If IsNothing(Context.Cache("ComputersStatistics")) Then
            Dim Statistics As New Statistics
            StatisticsItem = Statistics.Computers
            Context.Cache("ComputersStatistics") = StatisticsItem
         Else
            StatisticsItem = Context.Cache("ComputersStatistics")
        End If
        Return StatisticsItem
    End Function

    <WebMethod()> Public Function GetUsersStatistics() As List(Of StatisticItem)
        Dim StatisticsItem As New List(Of StatisticItem)
            ' The same fill-on-miss pattern as GetComputersStatistics, here under the key
            ' "UsersStatistics".
            If IsNothing(Context.Cache("UsersStatistics")) Then
                Dim Statistics As New Statistics
            StatisticsItem = Statistics.Users
            Context.Cache("UsersStatistics") = StatisticsItem
            Else
            StatisticsItem = Context.Cache("UsersStatistics")
            End If
        Return StatisticsItem
    End Function


    <WebMethod()> Public Function GetGroupsStatistics() As List(Of StatisticItem)
        Dim StatisticsItem As New List(Of StatisticItem)
        ' The same pattern under the key "GroupsStatistics", filled from Statistics.Groups.
        If IsNothing(Context.Cache("GroupsStatistics")) Then
            Dim Statistics As New Statistics
            StatisticsItem = Statistics.Groups
            Context.Cache("GroupsStatistics") = StatisticsItem
            Else
            StatisticsItem = Context.Cache("GroupsStatistics")
            End If
        Return StatisticsItem
    End Function

    <WebMethod()> Public Function GetOthersStatistics() As List(Of StatisticItem)
        Dim StatisticsItem As New List(Of StatisticItem)
        ' The same pattern under the key "OthersStatistics", filled from Statistics.Others.
        If IsNothing(Context.Cache("OthersStatistics")) Then
            Dim Statistics As New Statistics
            StatisticsItem = Statistics.Others
            Context.Cache("OthersStatistics") = StatisticsItem
        Else
            StatisticsItem = Context.Cache("OthersStatistics")
        End If
        Return StatisticsItem
    End Function

End Class
