''' <summary>
''' Custom attribute that tags a property with the directory attribute name it stands for.
''' </summary>
Public Class ADAttribute : Inherits System.Attribute

    ' Private
    Private _Name As String

    ' Constructor
    Public Sub New(ByVal name As String)
        _Name = name
    End Sub

    ' Public
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property

End Class
