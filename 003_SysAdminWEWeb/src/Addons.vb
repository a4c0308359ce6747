''' <summary>
''' A plain record describing one add-on, passed in by the caller to AddonsService.Install.
''' </summary>
Public Class Addons
    Public Structure AddonStructure
        Public Name As String
        Public Description As String
        Public Assembly As String
        Public Type As String
        Public Section As String
        Public Version As String
        Public Author As String
    End Structure
End Class
