''' <summary>
''' Holds account settings as one Boolean per flag, named after the userAccountControl flags. No
''' code here converts to or from the integer form. Every flag starts False because the constructor
''' sets nothing, so a fresh instance means no flags are set until some other code fills it.
''' </summary>
Public Class UserAccountControl
    Public Property Script() As Boolean
    Public Property AccountDisable() As Boolean
    Public Property HomeDirRequired() As Boolean
    Public Property Lockout() As Boolean
    Public Property PasswordNotRequired() As Boolean
    Public Property PasswdCantChange() As Boolean
    Public Property EncryptedTextPwdAllOwed() As Boolean
    Public Property TempDuplicateAccount() As Boolean
    Public Property NormalAccount() As Boolean
    Public Property InterDomainTrustAccount() As Boolean
    Public Property WorkstationTrustAccount() As Boolean
    Public Property ServerTrustAccount() As Boolean
    Public Property DontExpirePassword() As Boolean
    Public Property MnsLogonAccount() As Boolean
    Public Property SmartCardRequired() As Boolean
    Public Property TrustedForDelegation() As Boolean
    Public Property NotDelegated() As Boolean
    Public Property UseDesKeyOnly() As Boolean
    Public Property DontReqPreAuth() As Boolean
    Public Property PasswordExpired() As Boolean
    Public Property TrustedToAuthForDelegation() As Boolean
    Public Property Reserved4() As Boolean
    Public Property Reserved1024() As Boolean
    Public Property Reserved16384() As Boolean
    Public Property Reserved32768() As Boolean

    Public Sub New()

    End Sub
End Class
