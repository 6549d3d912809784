''' <summary>
''' Holds an immutable short code and long display name, set once in the constructor. ToString
''' returns the long name, so list controls show it even when not bound to LongName.
''' </summary>
Public Class LanguagePair
    Private myShortName As String
    Private myLongName As String

    Public Sub New(ByVal shortName As String, ByVal longName As String)
        myShortName = shortName
        myLongName = longName
    End Sub

    Public ReadOnly Property ShortName() As String
        Get
            Return myShortName
        End Get
    End Property

    Public ReadOnly Property LongName() As String
        Get
            Return myLongName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return LongName
    End Function
End Class
