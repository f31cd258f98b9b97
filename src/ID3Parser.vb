''' <summary>
''' Declares two operations without arguments, GetId3 and SaveId3, and six functions that return
''' strings, among them the title and the artist.
''' </summary>
Public Interface ID3Parser
    Sub GetId3()

    Sub SaveId3()

    Function Nom() As String

    Function NomCourt() As String

    Function Version() As String

    Function Description() As String

    Function GetTitle() As String

    Function GetArtist() As String
End Interface
