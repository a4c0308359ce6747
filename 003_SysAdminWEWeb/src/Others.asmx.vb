Imports SysAdmin.AD
Imports SysAdmin.WMI
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Net.NetworkInformation
''' <summary>
''' Publishes computer listing, detail, edit, delete, reachability and count operations. All of them
''' check Authentication.IsValid on the request user first.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ComputersService
    Inherits System.Web.Services.WebService

    <WebMethod()> Public Function GetComputers(ByVal Value As String, ByVal Sort As String) As List(Of ComputersListItem)
        Dim ComputerList As New List(Of ComputersListItem)
        If Authentication.IsValid(Context.User) Then
            ' The cache key joins "Computers", Value and Sort with no separator, so different
            ' pairs can produce the same key. Unauthenticated callers get an empty list, and the
            ' cache is not touched.
            If IsNothing(Context.Cache("Computers" & Value & Sort)) Then
                Dim Computers As New Computers
                ComputerList = Computers.List(Value, Sort)
                Context.Cache("Computers" & Value & Sort) = ComputerList
             Else
                ComputerList = Context.Cache("Computers" & Value & Sort)
            End If
         End If
        Return ComputerList
    End Function


    <WebMethod()> Public Function GetComputerProperties(ByVal GuidId As String) As ComputerProperties
        Dim ComputerProperties As New ComputerProperties
        ' There is no caching here. Unauthenticated callers get the unfilled ComputerProperties
        ' constructed above.
        If Authentication.IsValid(Context.User) Then
             Dim Computers As New Computers
            ComputerProperties = Computers.Detail(GuidId)
        End If
        Return ComputerProperties
    End Function

    <WebMethod()> Public Sub SetComputerProperties(ByVal GuidId As String, ByVal computer As ComputerProperties)
        If Authentication.IsValid(Context.User) Then
            Dim Computers As New Computers
            Computers.Edit(GuidId, computer)
            ' This is reached only if Edit returns without throwing.
            DirectoryCache.Clear()
         End If
    End Sub

    <WebMethod()> Public Sub DeleteComputer(ByVal GuidId As String)
        If Authentication.IsValid(Context.User) Then
             Dim Computers As New Computers
            Computers.Delete(GuidId)
            ' As with the edit, this is skipped when Delete throws.
            DirectoryCache.Clear()
        End If
    End Sub

    <WebMethod()> Public Function IsOnline(ByVal ComputerName As String) As ListItem
        Dim Property_Object As New ListItem
        Property_Object.Name = ComputerName
        ' Value starts as False. An unauthenticated call, a failed ping and any exception
        ' therefore all report the computer as offline, with the given name echoed back.
        Property_Object.Value = False
        
        If Authentication.IsValid(Context.User) Then
            Try
                Dim PingInfo As PingReply
                Using Ping As New System.Net.NetworkInformation.Ping
                    ' This overload of Ping.Send uses the library's default timeout. The reply is
                    ' kept after the Ping object is disposed and is inspected afterwards.
                    PingInfo = Ping.Send(ComputerName)
                End Using
                ' Any status other than Success counts as offline, for example TimedOut or
                ' DestinationHostUnreachable.
                If PingInfo.Status = System.Net.NetworkInformation.IPStatus.Success Then
                    Property_Object.Value = True
                Else
                    Property_Object.Value = False
                End If

            Catch
            End Try
         End If
        Return Property_Object
    End Function

    <WebMethod()> Public Function GetComputersCount(ByVal Name As String, ByVal Value As String) As ListItem
        Dim ComputersCount As Int32
        Dim Property_Object As New ListItem
        If Authentication.IsValid(Context.User) Then
            ' The key uses only Value, so calls with the same Value but a different Name share one
            ' cached count. Name is only copied into the result.
            If IsNothing(Context.Cache("ComputersCount" & Value)) Then
                ComputersCount = ADT(Of ComputersListItem).Count(Value)
                Context.Cache("ComputersCount" & Value) = ComputersCount
            Else
                ComputersCount = Context.Cache("ComputersCount" & Value)
            End If
            Property_Object.Name = Name
                Property_Object.Value = ComputersCount
            End If
            ' An unauthenticated caller gets a ListItem with neither Name nor Value assigned.
            Return Property_Object
    End Function
End Class
