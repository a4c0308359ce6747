Imports System.Management

''' <summary>
''' The devices of one computer, read through WMI.
''' </summary>
Public Class Hardware

    Private _ComputerName As String

    Public Sub New(ComputerName As String)
        _ComputerName = ComputerName
    End Sub

    ''' <summary>
    ''' One list per instance of the class DeviceType, e.g. Win32_LogicalDisk, holding all its
    ''' properties.
    ''' </summary>
    Public Function Properties(DeviceType As String) As List(Of List(Of ListItem))
        Dim result As New List(Of List(Of ListItem))
        For Each found As ManagementBaseObject In WMI.Query(_ComputerName, "SELECT * FROM " & DeviceType)
            Dim device As New List(Of ListItem)
            For Each data As PropertyData In found.Properties
                Dim item As New ListItem
                item.Name = data.Name
                item.Value = data.Value
                device.Add(item)
            Next
            result.Add(device)
        Next
        Return result
    End Function

End Class
