''' <summary>
''' Immutable key and value strings, fixed by the constructor; the two read-only properties return
''' them as passed, including Nothing.
''' </summary>
Public Class ResourceEnvironment
    Private _key As String
    Private _value As String
    Public Sub New(ByVal [Key] As String, [Value] As String)
        _key = Key
        _value = Value
    End Sub

    Public ReadOnly Property Key As String
        Get
            Return Me._key
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return Me._value
        End Get
    End Property

End Class
