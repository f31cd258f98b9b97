Imports TagLib

''' <summary>
''' The ID3v2 tag of an MP3 file, read and written through TagLibSharp. id3set fills the text
''' frames and one picture, then SaveId3 writes them into Filename when To_save is True.
''' </summary>
Public Class ID3
    Implements ID3Parser

    Public Filename As String
    Public To_save As Boolean = False
    ''' <summary>
    ''' Text frames by their id (TIT2, TPE1, ...): the ones to write, or the ones GetId3 read.
    ''' </summary>
    Private frames As New Dictionary(Of String, String)
    Private pictures As New List(Of TagLib.Picture)
    Private versione As String = ""

    Public Sub set_TTAG(ByVal frame As String, ByVal value As String)
        frames(frame) = value
    End Sub

    Public Sub add_APIC()
        pictures.Add(New TagLib.Picture())
    End Sub

    Public Function Get_nbAPIC() As Integer
        Return pictures.Count
    End Function

    Public Sub set_PictureMIME(ByVal i As Integer, ByVal mime As String)
        pictures(i).MimeType = mime
    End Sub

    Public Sub set_PictureType(ByVal i As Integer, ByVal type As Integer)
        pictures(i).Type = CType(type, PictureType)
    End Sub

    Public Sub set_PictureDescr(ByVal i As Integer, ByVal descr As String)
        pictures(i).Description = descr
    End Sub

    ''' <summary>
    ''' data holds one byte per character, as FileGet read the file. Asc gives each byte back, so
    ''' the picture is written exactly as downloaded.
    ''' </summary>
    Public Sub set_PictureData(ByVal i As Integer, ByVal data As String)
        Dim b(Len(data) - 1) As Byte
        For k As Integer = 0 To Len(data) - 1
            b(k) = CByte(Asc(data(k)))
        Next
        pictures(i).Data = New ByteVector(b)
    End Sub

    ''' <summary>
    ''' The decoded image is encoded as a JPEG only for a picture that has no data yet.
    ''' </summary>
    Public Sub set_Picture(ByVal i As Integer, ByVal img As System.Drawing.Image)
        If pictures(i).Data Is Nothing OrElse pictures(i).Data.Count = 0 Then
            Dim ms As New System.IO.MemoryStream
            img.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
            pictures(i).Data = New ByteVector(ms.ToArray())
        End If
    End Sub

    Public Sub SaveId3() Implements ID3Parser.SaveId3
        If Not To_save Then
            Exit Sub
        End If
        Dim f As TagLib.File = TagLib.File.Create(Filename)
        Dim tag As TagLib.Id3v2.Tag = f.GetTag(TagTypes.Id3v2, True)
        For Each frame As KeyValuePair(Of String, String) In frames
            ' COMM is a comment frame, every other id a text frame.
            If frame.Key = "COMM" Then
                tag.Comment = frame.Value
            Else
                tag.SetTextFrame(frame.Key, frame.Value)
            End If
        Next
        tag.Pictures = pictures.ToArray()
        f.Save()
        f.Dispose()
    End Sub

    Public Sub GetId3() Implements ID3Parser.GetId3
        Dim f As TagLib.File = TagLib.File.Create(Filename)
        Dim tag As TagLib.Id3v2.Tag = f.GetTag(TagTypes.Id3v2, False)
        frames.Clear()
        If Not tag Is Nothing Then
            versione = "2." & tag.Version.ToString
            For Each frame As TagLib.Id3v2.TextInformationFrame In tag.GetFrames(Of TagLib.Id3v2.TextInformationFrame)()
                frames(frame.FrameId.ToString) = frame.ToString
            Next
        End If
        f.Dispose()
    End Sub

    Public Function GetTitle() As String Implements ID3Parser.GetTitle
        Return If(frames.ContainsKey("TIT2"), frames("TIT2"), "")
    End Function

    Public Function GetArtist() As String Implements ID3Parser.GetArtist
        Return If(frames.ContainsKey("TPE1"), frames("TPE1"), "")
    End Function

    Public Function Version() As String Implements ID3Parser.Version
        Return versione
    End Function

    Public Function Nom() As String Implements ID3Parser.Nom
        Return "ID3v2"
    End Function

    Public Function NomCourt() As String Implements ID3Parser.NomCourt
        Return "ID3"
    End Function

    Public Function Description() As String Implements ID3Parser.Description
        Return "Tag ID3v2 dei file MP3, letti e scritti con TagLibSharp"
    End Function
End Class
