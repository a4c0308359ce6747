Imports System.Web

''' <summary>
''' The services keep directory lists, counts and statistics in the application cache. A change
''' made through them drops every entry, so the next call reads the directory again.
''' </summary>
Public Class DirectoryCache
    Public Shared Sub Clear()
        For Each Key As String In HttpRuntime.Cache.Cast(Of DictionaryEntry).Select(Function(Entry) CStr(Entry.Key)).ToList
            HttpRuntime.Cache.Remove(Key)
        Next
    End Sub
End Class
