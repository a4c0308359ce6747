''' <summary>
''' Pairs a display name with a value for list controls.
''' </summary>
Public Class ListItem

    ' Private
    Private _Name As String
    Private _Value As String

    ' Public
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but stored through CStr, so reading it back always yields a String, for example
    ''' 5 reads back as "5".
    ''' </summary>
    Public Property Value() As Object
        Get
            Return _Value
        End Get
        Set(ByVal value As Object)
            _Value = CStr(value)
        End Set
    End Property
End Class
