Imports SysAdmin.AD
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services

''' <summary>
''' Publishes the container listing as an ASMX web method. The two attributes set the SOAP namespace
''' and declare WS-I Basic Profile 1.1 conformance.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class ContainersService
    Inherits System.Web.Services.WebService

    <WebMethod()> Public Function GetContainers(ByVal Path As String) As List(Of ContainersListItem)
        Dim ContainerList As New List(Of ContainersListItem)
        If Authentication.IsValid(Context.User) Then
            ' Results are cached per path under "Containers" followed by Path. A Nothing Path
            ' concatenates as empty, giving the key "Containers". A caller that fails
            ' Authentication.IsValid gets an empty list, and the cache is neither read nor
            ' written.
            If IsNothing(Context.Cache("Containers" & Path)) Then
                Dim Containers As New Containers
                ContainerList = Containers.List(Path)
                Context.Cache("Containers" & Path) = ContainerList
            Else
                ContainerList = Context.Cache("Containers" & Path)
            End If
        End If
        Return ContainerList
    End Function
End Class
