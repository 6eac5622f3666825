''' <summary>
''' Bilmerke holds one brand row as three plain strings with no checks. Cars.HentBilmerkeliste fills
''' MerkeID, Merke and Merkekode from the first three columns of each AUTSYSMRK row, trimmed. The
''' Merke property reads and writes the _merketekst field.
''' </summary>
Public Class Bilmerke
    Private _merkeid As String
    Private _merketekst As String
    Private _merkekode As String

    Public Property MerkeID() As String
        Get
            Return Me._merkeid
        End Get
        Set(ByVal value As String)
            Me._merkeid = value
        End Set
    End Property
    Public Property Merkekode() As String
        Get
            Return Me._merkekode
        End Get
        Set(ByVal value As String)
            Me._merkekode = value
        End Set
    End Property
    Public Property Merke() As String
        Get
            Return Me._merketekst
        End Get
        Set(ByVal value As String)
            Me._merketekst = value
        End Set
    End Property

End Class
