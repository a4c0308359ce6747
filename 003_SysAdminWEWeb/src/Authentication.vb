Imports System.Security.Principal
Imports System.Web.Hosting.HostingEnvironment

Public Class Authentication
    ''' <summary>
    ''' Returns True only for an authenticated user whose name matches, ignoring case, a Name value
    ''' in the first table that DataSet.ReadXml builds from Administrators.config. The file is read
    ''' again on every call, and the scan stops at the first match.
    ''' </summary>
    Public Shared Function IsValid(User As IPrincipal) As Boolean
        Dim result As Boolean = False
        If User.Identity.IsAuthenticated Then
            Dim pDataSet As New DataSet
            pDataSet.ReadXml(ApplicationPhysicalPath & "/Config/Administrators.config")
            For i As Integer = 0 To pDataSet.Tables(0).Rows.Count - 1
                If pDataSet.Tables(0).Rows(i)("Name").ToString.ToLower = User.Identity.Name.ToLower Then
                    result = True
                    Exit For
                End If
            Next
        End If
        Return result
    End Function
End Class
