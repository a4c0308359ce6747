Imports System.Collections.Generic
Imports System.Web
Imports System.Web.Services
Imports System.ComponentModel
Imports System.Collections
Imports SysAdmin.WMI

''' <summary>
''' Passes WMI queries and hardware lookups for a named computer through to the SysAdmin.WMI
''' classes. Each call is gated by Authentication.IsValid, and no results are cached.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class WMI
    Inherits System.Web.Services.WebService

    <WebMethod()> Public Function GetProperties(ByVal ComputerName As String, ByVal QueryString As String, ByVal Params As ArrayList) As List(Of ListItem)
        Dim Items As List(Of ListItem) = New List(Of ListItem)
        ' ComputerName, QueryString and Params go to SysAdmin.WMI.WMI.GetProperties unchanged.
        ' Unauthenticated callers get an empty list.
        If Authentication.IsValid(Context.User) Then
            Dim WMI As New SysAdmin.WMI.WMI
            Items = WMI.GetProperties(ComputerName, QueryString, Params)
        End If
        Return Items
    End Function

    <WebMethod()> Public Function LoadValue(ByVal ComputerName As String, ByVal Type As String, ByVal Name As String) As Long

        ' The return variable is assigned only inside this block. So an unauthenticated call
        ' returns the Long default of 0.
        If Authentication.IsValid(Context.User) Then
            Dim WMI As New SysAdmin.WMI.WMI
            LoadValue = WMI.LoadValue(ComputerName, Type, Name)
        End If

    End Function


    <WebMethod()> Public Function GetHardware(ByVal ComputerName As String, ByVal DeviceType As String) As List(Of List(Of ListItem))
        Dim Items As List(Of List(Of ListItem)) = New List(Of List(Of ListItem))
        If Authentication.IsValid(Context.User) Then
            ' Hardware is constructed per call for the given computer and queried for DeviceType.
            ' The result is a list of property lists, and it is empty when authentication fails.
            Dim Hardware As New Hardware(ComputerName)
            Items = Hardware.Properties(DeviceType)
        End If
        Return Items
    End Function

End Class
