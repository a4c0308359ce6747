''' <summary>
''' Holds one computer's detail properties as auto-implemented values, each tagged with an
''' ADAttribute name so code reading these tags can pair a property with its directory attribute.
''' All values are strings. The class has no behavior or methods.
''' </summary>
Public Class ComputerProperties

#Region "Properties"
    <ADAttribute("Guid")>
    Public Property Guid() As String

    <ADAttribute("CN")>
    Public Property Name() As String

    <ADAttribute("description")>
    Public Property Description() As String

    <ADAttribute("location")>
    Public Property Location() As String

    <ADAttribute("managedBy")>
    Public Property ManagedBy() As String

    <ADAttribute("operatingSystem")>
    Public Property OperatingSystem() As String

    <ADAttribute("operatingSystemServicePack")>
    Public Property OperatingSystemServicePack() As String

    <ADAttribute("operatingSystemVersion")>
    Public Property OperatingSystemVersion() As String

    <ADAttribute("distinguishedName")>
    Public Property DistinguishedName() As String

    ''' <summary>
    ''' Tagged "name", while Name above is tagged "CN", so the two properties come from different
    ''' attributes.
    ''' </summary>
    <ADAttribute("name")>
    Public Property PreWindows2000() As String

    <ADAttribute("dNSHostName")>
    Public Property DNS() As String

    <ADAttribute("canonicalName")>
    Public Property CanonicalName() As String
#End Region

#Region "Methods"

#End Region
End Class
