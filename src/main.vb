''' <summary>
''' Three value structures each pair a name with a URL; oggettoincoda also carries a prog string and
''' a ProgressBar.
''' </summary>
Public Structure oggettoincoda
    Public nome As String
    Public url As String
    Public prog As String
    Public barra As ProgressBar
End Structure

Public Structure puntata
    Public nome As String
    Public url As String
End Structure

Public Structure programma
    Public nome As String
    Public url As String
End Structure
