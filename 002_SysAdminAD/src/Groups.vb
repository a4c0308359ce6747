' Reads, edits and deletes group objects in the directory. Groups passes an object Guid and a
' target type to the ADT and AD helpers. GroupProperties and GroupsListItem tag each property with
' the directory attribute it stands for. DetailByPath lets a caller that holds a path rather than
' a Guid reach the same GetProperties lookup that Detail uses.
Imports System.DirectoryServices

Public Class GroupProperties
    Private _Guid As String
    <ADAttribute("Guid")> Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property

    Private _Name As String
    <ADAttribute("CN")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Description As String
    <ADAttribute("description")> Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as the raw integer from groupType with no decoding, and Edit writes it back as it
    ''' stands.
    ''' </summary>
    Private _GroupType As Integer
    <ADAttribute("groupType")> Public Property GroupType() As Integer
        Get
            Return _GroupType
        End Get
        Set(ByVal value As Integer)
            _GroupType = value
        End Set
    End Property

    Private _DistinguishedName As String
    <ADAttribute("distinguishedName")> Public Property DistinguishedName() As String
        Get
            Return _DistinguishedName
        End Get
        Set(ByVal value As String)
            _DistinguishedName = value
        End Set
    End Property

    Private _EMail As String
    <ADAttribute("mail")> Public Property EMail() As String
        Get
            Return _EMail
        End Get
        Set(ByVal value As String)
            _EMail = value
        End Set
    End Property

    Private _Info As String
    <ADAttribute("info")> Public Property Info() As String
        Get
            Return _Info
        End Get
        Set(ByVal value As String)
            _Info = value
        End Set
    End Property

    ''' <summary>
    ''' Tagged with the member attribute, so it holds that attribute's values. It starts as an empty
    ''' list rather than Nothing, and Edit does not write it back.
    ''' </summary>
    Private _MemberOf As New List(Of String)
    <ADAttribute("member")> Public Property MemberOf() As List(Of String)
        Get
            Return _MemberOf
        End Get
        Set(ByVal value As List(Of String))
            _MemberOf = value
        End Set
    End Property

End Class

Public Class Groups

    ''' <summary>
    ''' Lists groups by passing the category group and CN to the ADT ListAll helper.
    ''' </summary>
    Public Function List() As List(Of GroupsListItem)
        Return ADT(Of GroupsListItem).ListAll("group", , "CN")
    End Function

    Public Function List(ByVal Value As String, ByVal Sort As String) As List(Of GroupsListItem)
        Return ADT(Of GroupsListItem).List(Value, Sort)
    End Function

    Public Function Detail(ByVal Guid As String) As GroupProperties
        Return ADT(Of GroupProperties).GetProperties(Guid)
    End Function

    ''' <summary>
    ''' AD.ConvertPathToGuid must return the Guid form that GetProperties expects, because its
    ''' result is passed on without any change.
    ''' </summary>
    Public Function DetailByPath(ByVal Path As String) As GroupProperties
        Dim Guid As String = AD.ConvertPathToGuid(Path)
        Return ADT(Of GroupProperties).GetProperties(Guid)
    End Function

    Public Sub Delete(ByVal Guid As String)
        AD.Delete(Guid)
    End Sub

    ''' <summary>
    ''' Writes back only description, mail, info and groupType, one AD.InvokeSet call each in that
    ''' order. Name, DistinguishedName and MemberOf on the passed object are ignored.
    ''' </summary>
    Public Sub Edit(ByVal Guid As String, ByVal group As GroupProperties)
        AD.InvokeSet(Guid, "description", group.Description)
        AD.InvokeSet(Guid, "mail", group.EMail)
        AD.InvokeSet(Guid, "info", group.Info)
        AD.InvokeSet(Guid, "groupType", group.GroupType)
    End Sub

End Class

''' <summary>
''' Row type for Groups.List, holding only the fields needed to show a group and to pass its Guid on
''' to Detail, Edit or Delete.
''' </summary>
Public Class GroupsListItem
    Private _Name As String
    <ADAttribute("CN")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Path As String
    <ADAttribute("Path")> Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property

    Private _Guid As String
    <ADAttribute("Guid")> Public Property Guid() As String
        Get
            Return _Guid
        End Get
        Set(ByVal value As String)
            _Guid = value
        End Set
    End Property

    Private _Description As String
    <ADAttribute("description")> Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property

End Class
