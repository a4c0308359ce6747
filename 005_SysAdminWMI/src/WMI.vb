Imports System.Management

''' <summary>
''' WQL queries against the WMI service of a computer. Errors such as an unreachable computer or a
''' bad query reach the caller.
''' </summary>
Public Class WMI

    Friend Shared Function Query(ComputerName As String, QueryString As String) As ManagementObjectCollection
        Dim scope As New ManagementScope("\\" & ComputerName & "\root\cimv2")
        Dim searcher As New ManagementObjectSearcher(scope, New ObjectQuery(QueryString))
        Return searcher.Get()
    End Function

    ''' <summary>
    ''' Runs the query and returns, for each object found, one item per name in Params.
    ''' </summary>
    Public Function GetProperties(ComputerName As String, QueryString As String, Params As ArrayList) As List(Of ListItem)
        Dim result As New List(Of ListItem)
        For Each found As ManagementBaseObject In Query(ComputerName, QueryString)
            For Each Name As String In Params
                Dim item As New ListItem
                item.Name = Name
                item.Value = found(Name)
                result.Add(item)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Property Name of the first instance of class Type, e.g. Win32_Processor LoadPercentage.
    ''' </summary>
    Public Function LoadValue(ComputerName As String, Type As String, Name As String) As Long
        For Each found As ManagementBaseObject In Query(ComputerName, "SELECT " & Name & " FROM " & Type)
            Return CLng(found(Name))
        Next
        Return 0
    End Function

End Class
