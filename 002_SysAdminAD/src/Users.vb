''' <summary>
''' Reads, creates, edits and deletes directory user objects addressed by Guid, handing directory
''' access to the AD and ADT helpers. After a read, the userAccountControl integer is decoded into a
''' UserAccountControl by GetUserAccountControl. Before a write, SetUserAccountControl encodes it
''' back for AD.InvokeSet. Edit re-reads the user through Detail first, so the stored group
''' memberships can be diffed against the requested ones. Create checks that the account name is
''' free, creates the object, and deletes it again if the password is rejected.
''' </summary>
Public Class Users
    ''' <summary>
    ''' Returns a list of users
    ''' </summary>
    Public Function List() As List(Of UsersListItem)
        ' Sorted by CN. Unlike List(Value, Sort), this does not decode UserAccountInt, so each
        ' item keeps its default all-False UserAccount.
        Return ADT(Of UsersListItem).ListAll("user", "person", "CN")
    End Function
    Public Function ListByManager(Manager As String) As List(Of UsersListItem)
        Dim strValue As String = String.Empty

        ' A Nothing string also equals "" in VB, so Nothing lands here too. The negated presence
        ' test (!(manager=*)) then selects users with no manager attribute at all.
        If Manager = "" Then
            strValue = "(&(objectCategory=user)(objectClass=user)(!(manager=*)))"
        Else
            strValue = "(&(objectCategory=user)(objectClass=user)(manager=" & EscapeFilterValue(Manager.Replace("LDAP://", "")) & "))"
        End If

        ' Calls ADT directly rather than the List(Value, Sort) overload, so UserAccount in these
        ' results is not decoded.
        Return ADT(Of UsersListItem).List(strValue, "CN")
    End Function
    Private Shared Function EscapeFilterValue(Value As String) As String
        ' Writes each special filter character as a backslash and two hex digits, e.g. a*b becomes
        ' a\2ab. The backslash must be replaced first; otherwise the backslashes added by the
        ' later replacements would be escaped again.
        Return Value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function
    ''' <summary>
    ''' Value is passed to ADT as a raw LDAP filter without escaping; Sort goes through unchanged.
    ''' </summary>
    Public Function List(Value As String, Sort As String) As List(Of UsersListItem)
        Dim result As List(Of UsersListItem) = ADT(Of UsersListItem).List(Value, Sort)

        ' Decodes each item's flags in place. UsersListItem is a class, so assigning through tmp
        ' changes the item held in the list.
        For i = 0 To result.Count - 1
            Dim tmp As UsersListItem = result(i)
            tmp.UserAccount = GetUserAccountControl(tmp.UserAccountInt)
        Next

        Return result
    End Function
    ''' <summary>
    ''' Returns all of the details of a user 
    ''' </summary>
    ''' <param name="Guid">Guid of the user</param>
    Public Function Detail(Guid As String) As UserProperties
        Dim usr As UserProperties = ADT(Of UserProperties).GetProperties(Guid)
        ' primaryGroupID holds a group token, not a path, so it is resolved to the group's path by
        ' a separate lookup.
        usr.PrimaryGroupPath = AD.GetGroupPathByPrimaryGroupToken(usr.PrimaryGroupID)


        usr.UserAccount = GetUserAccountControl(usr.UserAccountInt)

        Return usr
    End Function
    Public Sub Delete(Guid As String)
        ' Also used by Create to remove a freshly created user whose password was rejected.
        AD.Delete(Guid)
    End Sub
    ''' <summary>
    ''' Edits and sets the Active Directory object based on the properties passed into the user object.
    ''' </summary>
    ''' <param name="Guid">The Guid of the user</param>
    ''' <param name="user">The user properties object containing the updated values</param>
    Public Sub Edit(Guid As String,
                    user As UserProperties)

        ' Read before any write, so OldUser.MemberOf holds the memberships as they stood before
        ' this edit; the group diff below depends on that snapshot.
        Dim OldUser As UserProperties = Detail(Guid)

        'DisplayName
        AD.InvokeSet(Guid, "displayName", user.DisplayName)
        'Description
        AD.InvokeSet(Guid, "description", user.Description)
        'ProfilePath
        AD.InvokeSet(Guid, "profilePath", user.ProfilePath)
        'LogonScript
        AD.InvokeSet(Guid, "scriptPath", user.LogonScript)
        'Home directory and drive
        AD.InvokeSet(Guid, "homeDirectory", user.HomeDirectory)
        ' Each field is written unconditionally from user, so a field left unset in user is sent
        ' as well, not skipped.
        AD.InvokeSet(Guid, "homeDrive", user.HomeDrive)

        'User Account Control
        AD.InvokeSet(Guid, "userAccountControl", SetUserAccountControl(user.UserAccount))

        'First Name
        AD.InvokeSet(Guid, "givenName", user.FirstName)
        'Initials
        AD.InvokeSet(Guid, "initials", user.Initials)
        'Last Name
        AD.InvokeSet(Guid, "sn", user.LastName)
        'Office
        AD.InvokeSet(Guid, "physicalDeliveryOfficeName", user.Office)
        'Phone Number
        AD.InvokeSet(Guid, "telephoneNumber", user.Telephone)
        'EMail
        AD.InvokeSet(Guid, "mail", user.EMail)
        'HomePage
        AD.InvokeSet(Guid, "wWWHomePage", user.HomePage)

        'User Must Change Password at next logon
        If user.UserMustChangePasswordAtNextLogon Then
            ' Writing 0 to pwdLastSet forces a password change at the next logon. A False flag
            ' leaves pwdLastSet untouched, so it does not clear a requirement already in place.
            AD.InvokeSet(Guid, "pwdLastSet", 0)
        End If



        'Address Tab
        'Street
        AD.InvokeSet(Guid, "streetAddress", user.Street)
        'POBox
        AD.InvokeSet(Guid, "postOfficeBox", user.POBox)
        'City
        AD.InvokeSet(Guid, "l", user.City)
        'State
        AD.InvokeSet(Guid, "st", user.State)
        'Postal Code
        AD.InvokeSet(Guid, "postalCode", user.PostalCode)
        'Country
        AD.InvokeSet(Guid, "co", user.Country)
        ' The country name (co) and the country code (c) are separate attributes, and neither is
        ' derived from the other here.
        AD.InvokeSet(Guid, "c", user.CountryCode)

        'Telephone Tab
        'Telephone Numbers
        'Home
        AD.InvokeSet(Guid, "homePhone", user.HomePhone)
        'Pager
        AD.InvokeSet(Guid, "pager", user.Pager)
        'Mobile
        AD.InvokeSet(Guid, "mobile", user.Mobile)
        'Fax
        AD.InvokeSet(Guid, "facsimileTelephoneNumber", user.Fax)
        'IP Phone
        AD.InvokeSet(Guid, "ipPhone", user.IPPhone)
        'Notes
        AD.InvokeSet(Guid, "info", user.Info)

        'Organization Tab
        'Title
        AD.InvokeSet(Guid, "title", user.Title)
        'Department
        AD.InvokeSet(Guid, "department", user.Department)
        'Company
        AD.InvokeSet(Guid, "company", user.Company)
        'Manager
        AD.InvokeSet(Guid, "manager", user.Manager)

        'Picture
        AD.InvokeSetBytes(Guid, "thumbnailPhoto", user.Photo)

        'Member of Tab
        If Not IsNothing(user.MemberOf) Then
            ' Each stored group starts marked IsDeleted. A requested group that matches one clears
            ' that flag, and a requested group with no match is appended as IsNew. The list thus
            ' ends up holding both differences between the stored and requested sets.
            Dim memberList As New List(Of Members)

            If Not IsNothing(OldUser.MemberOf) Then
                'Create a list of existing members for comparison
                For i = 0 To OldUser.MemberOf.Count - 1
                    Dim m As New Members
                    m.IsNew = False
                    ' Assume removal until the requested list shows the group is still wanted.
                    m.IsDeleted = True
                    m.Path = OldUser.MemberOf(i)
                    memberList.Add(m)
                Next
            End If

            'Find members added
            For i = 0 To user.MemberOf.Count - 1
                Dim Found As Boolean = False
                For x = 0 To memberList.Count - 1
                    If memberList(x).Path = user.MemberOf(i) Then
                        ' Members is a Structure, so the element is copied out, changed and stored
                        ' back; assigning memberList(x).IsDeleted directly would not compile.
                        Dim tmp As Members
                        tmp = memberList(x)
                        tmp.IsDeleted = False
                        memberList(x) = tmp
                        Found = True
                        ' Stops at the first match. A group listed twice in the request matches
                        ' the same entry both times, so it is never appended twice.
                        Exit For
                    End If
                Next
                ' E.g. stored {A, B} and requested {B, C}: A stays IsDeleted, B is cleared, and C
                ' is appended as IsNew, giving one removal and one addition.
                If Not Found Then
                    'Did not find a match, added
                    Dim m As New Members
                    m.IsNew = True
                    m.IsDeleted = False
                    m.Path = user.MemberOf(i)
                    memberList.Add(m)
                End If
            Next


            ' Changes are applied only after the whole diff is built. No entry is both IsNew and
            ' IsDeleted, so each entry causes at most one call.
            For i = 0 To memberList.Count - 1
                Dim m As Members
                m = memberList(i)

                If m.IsNew Then
                    ' The member added to or removed from the group at m.Path is
                    ' user.DistinguishedName, taken from the caller's object rather than OldUser.
                    AD.MemberOfAdd(user.DistinguishedName, m.Path)
                End If

                If m.IsDeleted Then
                    AD.MemberOfDelete(user.DistinguishedName, m.Path)
                End If

            Next
        End If


    End Sub

    ''' <summary>
    ''' Outcome codes that Create returns instead of throwing.
    ''' </summary>
    Public Enum CreateUserErrors
        None
        UserExists
        PasswordBad
        Other
    End Enum
    ''' <summary>
    ''' One working entry of Edit's membership diff: Path is a group, and the flags say whether the
    ''' user must be added to it or removed from it.
    ''' </summary>
    Private Structure Members
        Public Path As String
        Public IsNew As Boolean
        Public IsDeleted As Boolean
    End Structure
    Public Function Create(Path As String, User As UserProperties, UserPassword As String) As CreateUserErrors
        Try
            ' Uniqueness is checked on samAccountName among user objects, not on the CN passed to
            ' CreateObject.
            If Not AD.IsExists(User.AccountName, "user", "samAccountName") Then
                ' CreateObject returns the new object's Guid, which every later call uses to
                ' address it.
                Dim Guid As String = AD.CreateObject(Path, User.Name, "user")
                'User Login
                AD.InvokeSet(Guid, "samAccountName", User.AccountName)
                'User Password
                Try
                    ' The password is set right after the account name and before the other
                    ' attributes, so a rejected password needs only the bare object deleted before
                    ' PasswordBad is returned.
                    AD.Invoke(Guid, "SetPassword", UserPassword)
                Catch
                    Delete(Guid)
                    Return CreateUserErrors.PasswordBad
                End Try

                'DisplayName
                AD.InvokeSet(Guid, "displayName", User.DisplayName)

                'User Account Control
                AD.InvokeSet(Guid, "userAccountControl", SetUserAccountControl(User.UserAccount))

                'User Must Change Password at next logon
                If User.UserMustChangePasswordAtNextLogon Then
                    AD.InvokeSet(Guid, "pwdLastSet", 0)
                End If
            Else
                Return CreateUserErrors.UserExists
            End If
        Catch
            ' Any other exception maps to Other, including one thrown by the existence check, by
            ' CreateObject, or by the rollback Delete in the inner handler.
            Return CreateUserErrors.Other
        End Try

        Return CreateUserErrors.None
    End Function

    ''' <summary>
    ''' Builds the integer by adding the bit weight of each True flag. Every weight is a distinct
    ''' power of two, so the addition equals a bitwise Or. E.g. NormalAccount plus
    ''' DontExpirePassword gives 512 + 65536 = 66048.
    ''' </summary>
    Public Function SetUserAccountControl(User As UserAccountControl) As Integer
        Dim result As Integer = 0
        If User.Script Then
            result += 1
        End If

        If User.AccountDisable Then
            result += 2
        End If

        If User.HomeDirRequired Then
            result += 8
        End If

        If User.Lockout Then
            result += 16
        End If

        If User.PasswordNotRequired Then
            result += 32
        End If

        If User.EncryptedTextPwdAllOwed Then
            result += 128
        End If

        If User.TempDuplicateAccount Then
            result += 256
        End If

        If User.NormalAccount Then
            result += 512
        End If

        If User.InterDomainTrustAccount Then
            result += 2048
        End If

        If User.WorkstationTrustAccount Then
            result += 4096
        End If

        If User.ServerTrustAccount Then
            result += 8192
        End If

        If User.DontExpirePassword Then
            result += 65536
        End If

        If User.MnsLogonAccount Then
            result += 131072
        End If

        If User.SmartCardRequired Then
            result += 262144
        End If

        If User.TrustedForDelegation Then
            result += 524288
        End If

        If User.NotDelegated Then
            result += 1048576
        End If

        If User.UseDesKeyOnly Then
            result += 2097152
        End If

        If User.DontReqPreAuth Then
            result += 4194304
        End If

        If User.PasswordExpired Then
            result += 8388608
        End If

        If User.TrustedToAuthForDelegation Then
            result += 16777216
        End If

        ' The reserved weights are added last, but the order makes no difference because no
        ' weights overlap.
        If User.Reserved4 Then
            result += 4
        End If

        If User.Reserved1024 Then
            result += 1024
        End If

        If User.Reserved16384 Then
            result += 16384
        End If

        If User.Reserved32768 Then
            result += 32768
        End If

        Return result

    End Function
    ''' <summary>
    ''' Reverses SetUserAccountControl by setting each property whose bit is present in Value. E.g.
    ''' 66050 = 65536 + 512 + 2 sets DontExpirePassword, NormalAccount and AccountDisable.
    ''' </summary>
    Public Function GetUserAccountControl(Value As Integer) As UserAccountControl

        Dim result As New UserAccountControl

        If (Value And 1) = 1 Then
            result.Script = True
        End If

        If (Value And 2) = 2 Then
            result.AccountDisable = True
        End If

        If (Value And 8) = 8 Then
            result.HomeDirRequired = True
        End If

        If (Value And 16) = 16 Then
            result.Lockout = True
        End If

        If (Value And 32) = 32 Then
            result.PasswordNotRequired = True
        End If

        If (Value And 128) = 128 Then
            result.EncryptedTextPwdAllOwed = True
        End If

        If (Value And 256) = 256 Then
            result.TempDuplicateAccount = True
        End If

        If (Value And 512) = 512 Then
            result.NormalAccount = True
        End If

        If (Value And 2048) = 2048 Then
            result.InterDomainTrustAccount = True
        End If

        If (Value And 4096) = 4096 Then
            result.WorkstationTrustAccount = True
        End If

        If (Value And 8192) = 8192 Then
            result.ServerTrustAccount = True
        End If

        If (Value And 65536) = 65536 Then
            result.DontExpirePassword = True
        End If

        If (Value And 131072) = 131072 Then
            result.MnsLogonAccount = True
        End If

        If (Value And 262144) = 262144 Then
            result.SmartCardRequired = True
        End If

        If (Value And 524288) = 524288 Then
            result.TrustedForDelegation = True
        End If

        If (Value And 1048576) = 1048576 Then
            result.NotDelegated = True
        End If

        If (Value And 2097152) = 2097152 Then
            result.UseDesKeyOnly = True
        End If

        If (Value And 4194304) = 4194304 Then
            result.DontReqPreAuth = True
        End If

        If (Value And 8388608) = 8388608 Then
            result.PasswordExpired = True
        End If

        If (Value And 16777216) = 16777216 Then
            result.TrustedToAuthForDelegation = True
        End If


        ' Reserved bits are decoded too, so an Edit after Detail writes the same values back for
        ' them.
        If (Value And 4) = 4 Then
            result.Reserved4 = True
        End If


        If (Value And 1024) = 1024 Then
            result.Reserved1024 = True
        End If

        If (Value And 16384) = 16384 Then
            result.Reserved16384 = True
        End If

        If (Value And 32768) = 32768 Then
            result.Reserved32768 = True
        End If


        Return result

    End Function

    ''' <summary>
    ''' Sets the password first, so a rejected password throws before anything else changes. It then
    ''' writes pwdLastSet 0 to force a change at the next logon and LockOutTime 0 to clear a
    ''' lockout.
    ''' </summary>
    Public Sub ResetPassword(Guid As String, UserPassword As String)
        AD.Invoke(Guid, "SetPassword", UserPassword)
        AD.InvokeSet(Guid, "pwdLastSet", 0)
        AD.InvokeSet(Guid, "LockOutTime", 0)
    End Sub
End Class
