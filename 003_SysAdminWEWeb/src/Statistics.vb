Imports SysAdmin.AD
Imports System.Web.Hosting.HostingEnvironment

''' <summary>
''' One row read from a Config/General preset file; Value is the argument passed to ADT.Count for
''' that row.
''' </summary>
Public Class Presets
    Public Name As String
    Public Description As String
    Public Sort As String
    Public Value As String
End Class

Public Class StatisticItem
    Public Property Type As String
    Public Property Title As String
    Public Property Description As String
    Public Property Count As Integer
    Public Property Sort As String
    Public Property Value As String
End Class

Public Class Statistics
    ''' <summary>
    ''' Count arrives as a String and is converted implicitly to the Integer property: "12" becomes
    ''' 12, while text that is not a number throws InvalidCastException.
    ''' </summary>
    Public Function NewStatisticItem(Type As String, Title As String, Description As String, Count As String, Value As String, Sort As String) As StatisticItem
        Dim result As New StatisticItem
        result.Type = Type
        result.Title = Title
        result.Description = Description
        result.Count = Count
        result.Value = Value
        result.Sort = Sort
        Return result
    End Function

    ''' <summary>
    ''' Each preset row in Computers.config becomes one item, in file order, with one ADT.Count call
    ''' per row.
    ''' </summary>
    Public Function Computers() As List(Of StatisticItem)
        Dim result As New List(Of StatisticItem)

        For Each preset In Load("Computers")
            result.Add(NewStatisticItem("Computers", preset.Name, preset.Description, SysAdmin.AD.ADT(Of ComputersListItem).Count(preset.Value), preset.Value, preset.Sort))
        Next

        Return result
    End Function

    Public Function Users() As List(Of StatisticItem)
        Dim result As New List(Of StatisticItem)

        For Each preset In Load("Users")
            result.Add(NewStatisticItem("Users", preset.Name, preset.Description, SysAdmin.AD.ADT(Of UsersListItem).Count(preset.Value), preset.Value, preset.Sort))
        Next

        Return result
    End Function

    Public Function Groups() As List(Of StatisticItem)
        Dim result As New List(Of StatisticItem)

        For Each preset In Load("Groups")
            result.Add(NewStatisticItem("Groups", preset.Name, preset.Description, SysAdmin.AD.ADT(Of GroupsListItem).Count(preset.Value), preset.Value, preset.Sort))
        Next

        Return result
    End Function

    Public Function Others() As List(Of StatisticItem)
        Dim result As New List(Of StatisticItem)

        For Each preset In Load("Others")
            ' Others counts with the same ADT(Of UsersListItem) as Users; only the preset file and
            ' the Type label differ.
            result.Add(NewStatisticItem("Others", preset.Name, preset.Description, SysAdmin.AD.ADT(Of UsersListItem).Count(preset.Value), preset.Value, preset.Sort))
        Next

        Return result
    End Function

    ''' <summary>
    ''' For PresetName "Users" this reads &lt;app&gt;\Config\General\Users.config. Every row of the
    ''' first table must have Name, Description, Sort and Value columns, or the DataRow indexer
    ''' throws ArgumentException.
    ''' </summary>
    Private Function Load(PresetName As String) As List(Of Presets)
        Dim result As New List(Of Presets)
        Dim pDataSet As New DataSet
        pDataSet.ReadXml(ApplicationPhysicalPath & "\Config\General\" & PresetName & ".config")
        For i As Integer = 0 To pDataSet.Tables(0).Rows.Count - 1
            Dim preset As New Presets
            preset.Name = pDataSet.Tables(0).Rows(i)("Name").ToString
            preset.Description = pDataSet.Tables(0).Rows(i)("Description").ToString
            preset.Sort = pDataSet.Tables(0).Rows(i)("Sort").ToString
            preset.Value = pDataSet.Tables(0).Rows(i)("Value").ToString
            result.Add(preset)
        Next
        Return result
    End Function
End Class
