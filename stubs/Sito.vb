' The stand-in site, not the real one: a small HTTP server on 127.0.0.1 that takes the place of
' the radio site's show and episode pages, its MP3s and logo, and the old schedule with its feeds
' and pictures, none of which can be reached here. The program reaches it through http_proxy (the
' request line holds the whole address). Each answer is made at its request from sito.txt.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class Sito
    Private Const PAGINA As String = "http://www.m2o.it/reloaded/index.php"
    Private Const PALINSESTO As String = "http://palinsesto.example/palinsesto.php"
    Private Const MP3SITO As String = "http://download.m2o.it/reloaded/"
    Private dati As String
    Private ascolto As TcpListener

    ''' <summary>
    ''' Sito.exe PORT serves sito.txt, beside the program, until it is stopped.
    ''' </summary>
    Public Shared Sub Main(ByVal args As String())
        Dim s As New Sito(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sito.txt"))
        s.Avvia(Integer.Parse(args(0)))
        Console.WriteLine("Sito di prova su 127.0.0.1:" & args(0))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    Public Sub New(ByVal dati As String)
        Me.dati = dati
    End Sub

    Public Sub Avvia(ByVal porta As Integer)
        ascolto = New TcpListener(IPAddress.Loopback, porta)
        ascolto.Start()
        Dim th As New Threading.Thread(AddressOf Ascolta)
        th.IsBackground = True
        th.Start()
    End Sub

    Private Sub Ascolta()
        Do
            Dim th As New Threading.Thread(AddressOf Servi)
            th.IsBackground = True
            th.Start(ascolto.AcceptTcpClient())
        Loop
    End Sub

    ''' <summary>
    ''' One request to a connection: "GET address HTTP/1.x", the headers, then the answer, with
    ''' 404 where the data has nothing at that address. Big bodies go out in pieces of 64 KB, 20 ms
    ''' apart, so a download shows its progress and can be cancelled.
    ''' </summary>
    Private Sub Servi(ByVal cliente As Object)
        Using c As TcpClient = cliente, s As NetworkStream = c.GetStream()
            Dim r As New StreamReader(s, Encoding.ASCII)
            Dim url As String = r.ReadLine().Split(" "c)(1)
            Do While r.ReadLine() <> ""
            Loop
            Dim tipo As String = "text/html"
            Dim corpo As Byte() = Risposta(url, tipo)
            Dim stato As String = "200 OK"
            If corpo Is Nothing Then
                stato = "404 Not Found"
                corpo = Encoding.ASCII.GetBytes("Not Found")
            End If
            Dim testa As Byte() = Encoding.ASCII.GetBytes("HTTP/1.0 " & stato & vbCrLf & "Content-Type: " & tipo & vbCrLf & _
                "Content-Length: " & corpo.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            Try
                s.Write(testa, 0, testa.Length)
                For i As Integer = 0 To corpo.Length - 1 Step 65536
                    s.Write(corpo, i, Math.Min(65536, corpo.Length - i))
                    If i > 0 Then Threading.Thread.Sleep(20)
                Next
            Catch ex As IOException
                ' The program closed the connection: a cancelled download.
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The answer at url, or Nothing. Each data line adds its part to the page it belongs to; an
    ''' MP3 or a picture is the whole answer.
    ''' </summary>
    Private Function Risposta(ByVal url As String, ByRef tipo As String) As Byte()
        Dim testo As New StringBuilder
        Dim trovato As Boolean = False
        For Each riga As String In File.ReadAllLines(dati, Encoding.UTF8)
            Dim c As String() = riga.Split("|"c)
            Select Case c(0)
                Case "show"
                    If url = PAGINA & "?id=" & c(1) Then
                        testo.AppendLine("<h3>" & c(2) & "</h3>")
                        trovato = True
                    End If
                Case "ep"
                    If url = PAGINA & "?id=" & c(1) Then
                        testo.AppendLine("  <a href=""index.php?id=" & c(1) & "&idaudio=" & c(2) & """>" & c(4) & "</a>")
                    ElseIf url = PAGINA & "?idaudio=" & c(2) Then
                        testo.AppendLine("<a href=""" & MP3SITO & c(2) & ".mp3"">" & c(4) & "</a>")
                        trovato = True
                    ElseIf url = MP3SITO & c(2) & ".mp3" Then
                        tipo = "audio/mpeg"
                        Return Mp3(CInt(c(3)))
                    End If
                Case "data", "versione"
                    If url = PALINSESTO Then
                        testo.Append(c(0) & vbLf & c(1) & vbLf & vbLf)
                        trovato = True
                    End If
                Case "feed"
                    If url = PALINSESTO Then
                        testo.Append(c(1) & vbLf & c(2) & vbLf & vbLf)
                    ElseIf url = c(2) Then
                        testo.AppendLine("<image>" & c(3) & "</image>")
                        trovato = True
                    End If
                Case "item"
                    If url = c(1) Then
                        testo.AppendLine("<location>" & c(2) & "</location>")
                        testo.AppendLine("<annotation>" & c(4) & "</annotation>")
                    ElseIf url = c(2) Then
                        tipo = "audio/mpeg"
                        Return Mp3(CInt(c(3)))
                    End If
                Case "jpg"
                    If url = c(1) Then
                        tipo = "image/jpeg"
                        Return Jpeg(c(2))
                    End If
            End Select
        Next
        If Not trovato Then
            Return Nothing
        End If
        Return Encoding.UTF8.GetBytes(testo.ToString)
    End Function

    ''' <summary>
    ''' MPEG-1 Layer III frames of silence (128 kbit/s, 44.1 kHz, mono: 417 bytes each), as many as
    ''' fill kb kilobytes.
    ''' </summary>
    Private Function Mp3(ByVal kb As Integer) As Byte()
        Dim n As Integer = kb * 1024 \ 417 + 1
        Dim b(n * 417 - 1) As Byte
        For i As Integer = 0 To n - 1
            b(i * 417) = &HFF
            b(i * 417 + 1) = &HFB
            b(i * 417 + 2) = &H90
            b(i * 417 + 3) = &HC4
        Next
        Return b
    End Function

    Private Function Jpeg(ByVal testo As String) As Byte()
        Using bmp As New Bitmap(160, 110), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream
            g.Clear(Color.SteelBlue)
            g.DrawString(testo, SystemFonts.DefaultFont, Brushes.White, 10, 45)
            bmp.Save(ms, Imaging.ImageFormat.Jpeg)
            Return ms.ToArray()
        End Using
    End Function
End Class
