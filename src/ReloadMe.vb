' A form that builds a list of radio programs, shows each program's episodes, queues chosen
' episodes and downloads them as MP3 files with ID3 tags. At load, a background thread fills
' palinsesto by asking the site for page ids 0 to 199, then reads a line-based program list.
' Choosing a program fills listapuntate and listapuntatericerca through parse or parse_web. A
' double click copies the chosen episode into codapuntate with its own ProgressBar. Tscaricacoda
' then walks codapuntate from puntatacorr, and the WebFileDownloader events update the row at that
' index. codapuntate, coda.Items and percorsifile share positions, so every removal must keep them
' in step.
Imports System.IO
Imports System.Net

Public Class ReloadMe

    ''' <summary>
    ''' Shown in the window and tray titles, compared with the version record of the program list,
    ''' and written into the ID3 comment and composer frames.
    ''' </summary>
    Private version As String = "2.5.8"

    ''' <summary>
    ''' One program. id holds the site page id for scanned programs and -1 for entries from the
    ''' program list, and that sign picks parse_web or parse when the program is selected.
    ''' </summary>
    Structure programma
        Dim nome As String
        Dim id As Integer
        Dim url As String
        Dim piclnk As String
    End Structure
    Private palinsesto As New List(Of programma)
    ''' <summary>
    ''' One episode. parse_web fills both ids and leaves url empty; parse fills url and piclnk and
    ''' sets both ids to -1.
    ''' </summary>
    Structure puntata
        Dim nome As String
        Dim url As String
        Dim piclnk As String
        Dim id_programma As Integer
        Dim nomeprogramma As String
        Dim id_puntata As Integer
    End Structure
    ''' <summary>
    ''' One queued episode, holding the ProgressBar that mettibarra placed over its row in coda.
    ''' </summary>
    Structure oggettoincoda
        Dim nome As String
        Dim url As String
        Dim piclnk As String
        Dim id_programma As Integer
        Dim id_puntata As Integer
        Dim prog As String
        Dim barra As ProgressBar
    End Structure
    ''' <summary>
    ''' All episodes of the selected program. listapuntatericerca is the filtered subset and matches
    ''' puntate.Items one to one, so puntate.SelectedIndex indexes it directly.
    ''' </summary>
    Private listapuntate As New List(Of puntata)
    Private listapuntatericerca As New List(Of puntata)
    ''' <summary>
    ''' Parallel to coda.Items: entry n is the row n, and its barra sits over that row.
    ''' </summary>
    Private codapuntate As New List(Of oggettoincoda)

    ''' <summary>
    ''' Saved file path per queue position, written by Tscaricacoda and read by play and the tagging
    ''' step.
    ''' </summary>
    Private percorsifile As New List(Of String)
    Private barre As New List(Of ProgressBar)

    Private percorso As String = ""
    ''' <summary>
    ''' Index in codapuntate and coda.Items of the item being downloaded; every Downloader handler
    ''' colours the row at this index.
    ''' </summary>
    Private puntatacorr As Integer
    Private paladdress As String = "http://palinsesto.example/palinsesto.php"
    Private WithEvents Downloader As WebFileDownloader
    ''' <summary>
    ''' True when no queue has been started since the last completed run; the next double click then
    ''' clears the old queue before adding.
    ''' </summary>
    Private fatto As Boolean = True
    ''' <summary>
    ''' True while Tscaricacoda is running; it blocks a second run and the auto-start in
    ''' accoda_DoppioClick.
    ''' </summary>
    Private incorso As Boolean = False
    Private dimfile As Long = 0

    Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        scegli.RootFolder = Environment.SpecialFolder.Desktop
        perc.Text = Environment.CurrentDirectory
        percorso = Environment.CurrentDirectory

        ' The hint balloon appears only on the first start, and the flag is persisted by the
        ' Settings.Save in main_Close.
        If My.Settings.firstrun Then
            iconabarra.ShowBalloonTip(4000, "ReloadMe!", "Clicca sull'icona per far apparire/scomparie la finestra principale." & vbNewLine & _
                                            "L'icona diventa verde quando la coda è stata scaricata.", ToolTipIcon.Info)
            My.Settings.firstrun = False
        End If
        ' These options are written back to the settings in main_Close.
        saveonexit.Checked = My.Settings.saveonxit
        cartelle.Checked = My.Settings.usedir
        controllaagg.Checked = My.Settings.update
        scaricasubito.Checked = My.Settings.instantdnl


        ' The download thread sets the labels' text, and under Mono each change lays out the whole
        ' form on that thread, while the window paints the info link from its own. The controls
        ' keep fixed places, so the form's layout stays suspended.
        Me.SuspendLayout()
        th = New System.Threading.Thread(AddressOf t_palinsestoscan)
        th.Start()

        ' An empty saved path means the folder was not remembered, so the current directory set
        ' above stays in use.
        If My.Settings.path = "" Then
            memorizza.Checked = False
        Else
            memorizza.Checked = True
            perc.Text = My.Settings.path
            percorso = My.Settings.path
        End If


        status.Text = "Pronto..."
        Me.Text = "ReloadMe! " & version
        Dialog1.Label2.Text = "ReloadMe! " & version
        ' Both stay off until an item is queued or a download reports its size.
        scaricacoda.Enabled = False
        annulla.Enabled = False

        iconabarra.Icon = My.Resources.iconab

    End Sub

    ''' <summary>
    ''' Handles the same FormClosing event as main_Close; both stop a running Downloader.
    ''' </summary>
    Private Sub main_closing() Handles Me.FormClosing
        If Not Downloader Is Nothing Then
            Downloader.Abort()
        End If
        ' The scan and the queue end with the window, which their Invoke calls need.
        If Not th Is Nothing Then th.Abort()
        If Not t Is Nothing Then t.Abort()
    End Sub

    Private Sub main_Close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosing

        If Not Downloader Is Nothing Then
            Downloader.Abort()
        End If

        ' The chosen folder is kept only when memorizza is checked; otherwise the empty value
        ' sends the next start back to the current directory.
        If memorizza.Checked Then
            My.Settings.path = percorso
        Else
            My.Settings.path = ""
        End If
        My.Settings.update = controllaagg.Checked
        My.Settings.usedir = cartelle.Checked
        My.Settings.saveonxit = saveonexit.Checked
        My.Settings.instantdnl = scaricasubito.Checked
        My.Settings.Save()
        If saveonexit.Checked Then
            ' The queue is saved as salva saves it, to queue.ini, which carica reads.
            salva_Click(Nothing, Nothing)
        End If
        iconabarra.Dispose()

    End Sub

    Private Sub t_palinsestoscan()
        Dim i As Integer
        Dim pal As programma
        Dim nome As String
        ' Ids 0 to 199 are requested one at a time. This runs on the thread started in main_Load,
        ' so the form appears while the scan goes on. Its list and status changes, and those of
        ' controllapalinsesto_OLD, run on the window's thread through Invoke: under Mono, a control
        ' changed from here races the window painting it.
        For i = 0 To 199
            ' id2name returns an empty string for a missing page or any failure, and those ids add
            ' nothing.
            nome = id2name(i)
            If Not nome.Equals("") Then
                pal = New programma
                pal.id = i
                pal.nome = nome
                ' The same page parse_web later reads for the episode list.
                pal.url = "http://www.m2o.it/reloaded/index.php?id=" & i.ToString
                ' palinsesto.Add and the Items.Add through Invoke happen in the same order, so
                ' each index in programmi matches the same index in palinsesto.
                palinsesto.Add(pal)
                Invoke(Sub() programmi.Items.Add("* " & nome))
            End If
            Invoke(Sub() status.Text = "SCANSIONE NUOVO PALINSESTO... " & i.ToString & "/200")
        Next
        Invoke(Sub() status.Text = "SCANSIONE VECCHIO PALINSESTO...")
        ' Runs after the scan, so entries from the program list come after the scanned programs in
        ' both lists.
        controllapalinsesto_OLD()
        Invoke(Sub() status.Text = "PRONTO")
    End Sub

    ''' <summary>
    ''' Returns the trimmed text between the first "&lt;h3&gt;" and the next "&lt;/h3&gt;", cut at
    ''' its first hyphen: "&lt;h3&gt; Show - Friday &lt;/h3&gt;" gives "Show". A failed request or a
    ''' missing closing tag makes a call throw, and the Catch turns that into an empty string.
    ''' </summary>
    Private Function id2name(ByVal id As Integer) As String
        Try
            Dim req As WebRequest = WebRequest.Create("http://www.m2o.it/reloaded/index.php?id=" & id.ToString)

            Dim res As WebResponse = req.GetResponse
            Dim reader As StreamReader = New StreamReader(res.GetResponseStream)

            Dim s As String = reader.ReadToEnd

            req.Abort()
            res.Close()
            Dim posinizio As Integer = s.IndexOf("<h3>") + 4
            Dim posfine As Integer = s.IndexOf("</h3>", posinizio)
            Dim nome As String = s.Substring(posinizio, posfine - posinizio)
            nome = nome.Trim
            If nome.Contains("-") Then
                nome = nome.Substring(0, nome.IndexOf("-"))
                nome = nome.Trim
            End If
            Return nome
        Catch ex As Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Returns the text from the first occurrence of the download host up to the next double quote,
    ''' which ends the quoted link. When the host is absent, IndexOf returns -1, the second IndexOf
    ''' throws, and the result is an empty string.
    ''' </summary>
    Private Function getmp3link(ByVal id) As String
        Try
            Dim req As WebRequest = WebRequest.Create("http://www.m2o.it/reloaded/index.php?idaudio=" & id.ToString)

            Dim res As WebResponse = req.GetResponse
            Dim reader As StreamReader = New StreamReader(res.GetResponseStream)
            Dim s As String = reader.ReadToEnd

            req.Abort()
            res.Close()

            Dim posinizio As Integer = s.IndexOf("http://download.m2o.it")
            Dim posfine As Integer = s.IndexOf("""", posinizio)
            Dim link As String = s.Substring(posinizio, posfine - posinizio)
            link = link.Trim
            Return link
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reads the program list as three-line records: a name, a value and a discarded line. A "data"
    ''' record sets the date label, a "versione" record is checked against version, and any other
    ''' record becomes a program with id -1 whose value is its feed url.
    ''' </summary>
    Public Function controllapalinsesto_OLD() As Boolean

        Dim xmlstream As StreamReader = getfile(paladdress)
        If Not xmlstream Is Nothing Then
            Try
                Do While Not (xmlstream.EndOfStream)
                    Dim palin As New programma
                    palin.nome = xmlstream.ReadLine()
                    palin.url = xmlstream.ReadLine()
                    palin.id = -1
                    xmlstream.ReadLine()

                    If palin.nome = "data" Then
                        Invoke(Sub() datapal.Text = palin.url)
                    ElseIf palin.nome = "versione" Then
                        If My.Settings.update Then
                            ' StrComp returns nonzero for any difference, which converts to True:
                            ' "2.5.9" against "2.5.8" gives 1 and opens the dialog, while equal
                            ' strings give 0.
                            If StrComp(palin.url, version) Then
                                updatenotify.updtext.Text = "Disponibile nuova versione!" & vbNewLine & "In uso: " & version & vbNewLine & "Nuova: " & palin.url & vbNewLine & "Dai cazzo SCARICALAAA!"
                                updatenotify.ShowDialog()
                            End If
                        End If
                    Else
                        palinsesto.Add(palin)
                        Invoke(Sub() programmi.Items.Add(palin.nome))
                    End If
                Loop
            Catch
            End Try
            xmlstream.Close()
        End If
        Return True
    End Function
    ''' <summary>
    ''' Compares the nome members of the two arguments through late binding, so objects without nome
    ''' fail at run time.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer
        Return String.Compare(x.nome, y.nome)
    End Function

    ''' <summary>
    ''' Returns a reader over the response stream, which the caller must Close. On failure it shows
    ''' the connection error and returns Nothing, so every caller checks for Nothing first.
    ''' </summary>
    Private Function getfile(ByVal url As String) As System.IO.StreamReader
        Dim myreq As WebRequest
        Dim myresp As WebResponse
        Try
            myreq = WebRequest.Create(url)
            myresp = myreq.GetResponse
        Catch ex As Exception
            Invoke(Sub() status.Text = "ERRORE DI CONNESSIONE! Controlla la connessione a Internet!")
            Return Nothing
        End Try

        Return New StreamReader(myresp.GetResponseStream)
    End Function

    Private Function getfile1(ByVal name As String) As StreamReader
        Dim file As StreamReader
        file = New StreamReader(name)
        Return file
    End Function

    ''' <summary>
    ''' True when the request gets a response without an exception; for HTTP, error statuses raise
    ''' WebException, so a missing image gives False.
    ''' </summary>
    Private Function exists(ByVal url As String) As Boolean

        Dim myreq As WebRequest
        Dim myresp As WebResponse
        Try
            myreq = WebRequest.Create(url)

            myresp = myreq.GetResponse
        Catch ex As Exception
            Return False
        End Try
        myreq.Abort()
        myresp.Close()
        Return True
    End Function

    ''' <summary>
    ''' Collects episode links of the form &lt;a
    ''' href="index.php?id=P&amp;idaudio=A"&gt;Name&lt;/a&gt;. For &lt;a
    ''' href="index.php?id=12&amp;idaudio=345"&gt;Ep 1&lt;/a&gt; the code takes nome "Ep 1" (between
    ''' the first "&gt; and &lt;/a&gt;), id_programma 12 (between id= and &amp;idaudio) and
    ''' id_puntata 345 (between idaudio= and "&gt;).
    ''' </summary>
    Private Sub parse_web(ByVal webstream As StreamReader)
        Dim riga As String
        listapuntate.Clear()
        listapuntatericerca.Clear()
        riga = ""
        immagine.ImageLocation = "http://www.m2o.it/images/v3/m2o-logo.jpg"

        Do While Not webstream.EndOfStream
            riga = webstream.ReadLine
            Dim pos1 As Integer = riga.IndexOf("<a href=""index.php?id=")
            If pos1 > 0 Then
                pos1 = riga.IndexOf(""">") + 2
                Dim pos2 As Integer = riga.IndexOf("</a>")
                Dim puntat As New puntata
                puntat.nome = riga.Substring(pos1, pos2 - pos1)
                puntat.nome = puntat.nome.Trim()

                pos1 = riga.IndexOf("id=") + 3
                pos2 = riga.IndexOf("&idaudio")
                puntat.id_programma = Integer.Parse(riga.Substring(pos1, pos2 - pos1).Trim)
                ' The page belongs to the selected program, so the name comes from palinsesto at
                ' programmi's index, which relies on the two lists matching.
                puntat.nomeprogramma = palinsesto(programmi.SelectedIndex).nome

                pos1 = riga.IndexOf("idaudio=") + 8
                pos2 = riga.IndexOf(""">")
                puntat.id_puntata = Integer.Parse(riga.Substring(pos1, pos2 - pos1).Trim)

                ' Left empty; accoda_DoppioClick resolves the MP3 link from id_puntata when the
                ' episode is queued.
                puntat.url = ""
                puntat.piclnk = ""
                ' puntate.Items and both lists grow together, so their indices match.
                puntate.Items.Add(puntat.nome)
                listapuntate.Add(puntat)
                listapuntatericerca.Add(puntat)
            End If
        Loop
        Label4.Text = listapuntatericerca.Count.ToString & " puntate disponibili. Doppio click per accodare."
    End Sub

    ''' <summary>
    ''' Reads a feed line by line and cuts values out of tag lines by fixed lengths.
    ''' "&lt;location&gt;" is 10 characters and "&lt;/location&gt;" is 11, so
    ''' "&lt;location&gt;X&lt;/location&gt;" gives X. The image tags are 7 and 8 characters long,
    ''' and the annotation tags 12 and 13.
    ''' </summary>
    Private Sub parse(ByVal xmlstream As StreamReader)
        Dim riga As String = ""
        Dim first As Boolean = True
        Dim i As Integer = 0
        Dim lnk As String = ""
        Dim ann As String = ""
        listapuntate.Clear()
        listapuntatericerca.Clear()

        Dim puntat As puntata

        Do While Not (xmlstream.EndOfStream)
            riga = xmlstream.ReadLine()
            If riga.Contains("location") Then
                riga = riga.Trim
                riga = riga.Remove(0, 10)
                lnk = riga.Remove(riga.Length - 11, 11)
                i = i + 1
            End If
            If riga.Contains("image") Then
                ' Only the first image line counts; its picture becomes piclnk for every episode
                ' of the feed.
                If first Then
                    first = False
                    riga = riga.Trim
                    riga = riga.Remove(0, 7)
                    riga = riga.Remove(riga.Length - 8, 8)
                    ' exists asks for the image, and a failed request switches to the fallback
                    ' picture.
                    If Me.exists(riga) Then
                        immagine.ImageLocation = riga
                    Else
                        immagine.ImageLocation = "http://palinsesto.example/0.jpg"
                    End If
                End If
            End If
            If riga.Contains("annotation") Then
                riga = riga.Trim
                riga = riga.Remove(0, 12)
                ann = riga.Remove(riga.Length - 13, 13)
                ' The title is listed at once, but its episode is added to the lists only when the
                ' counter below reaches 2.
                puntate.Items.Add(ann)
                i = i + 1
            End If
            ' i counts location and annotation lines, so either order works: a location then an
            ' annotation make 2, and one episode is added with the last lnk and ann. puntat is a
            ' structure, so Add stores a copy and reusing the variable is harmless.
            If i = 2 Then
                puntat.nome = ann
                puntat.url = lnk
                puntat.piclnk = immagine.ImageLocation
                puntat.nomeprogramma = palinsesto(programmi.SelectedIndex).nome
                puntat.id_puntata = -1
                puntat.id_programma = -1
                listapuntate.Add(puntat)
                listapuntatericerca.Add(puntat)
                i = 0
            End If
        Loop
        Label4.Text = listapuntatericerca.Count.ToString & " puntate disponibili. Doppio click per accodare."
    End Sub

    Private Sub programmi_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles programmi.SelectedIndexChanged
        If programmi.SelectedIndex >= 0 Then
            Dim pos As Integer = programmi.SelectedIndex
            ' Only the filtered list is cleared here; parse and parse_web clear listapuntate
            ' themselves.
            listapuntatericerca.Clear()
            puntate.Items.Clear()
            ' A negative id marks a program from the list file whose url is a feed; scanned
            ' programs point to a site page.
            If palinsesto(pos).id < 0 Then
                Dim str As StreamReader = Me.getfile(palinsesto(pos).url)
                If Not str Is Nothing Then
                    Me.parse(str)
                    str.Close()
                End If
            Else
                Dim str As StreamReader = getfile(palinsesto(pos).url)
                If Not str Is Nothing Then
                    Me.parse_web(str)
                    str.Close()
                End If
            End If
        End If
    End Sub

    Private Sub Downloader_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles Downloader.FileDownloadSizeObtained
        ' The download thread raises this and the other Downloader events. They run on the window's
        ' thread, whose loop ticks Timer1 and paints what they change: under Mono, changes made
        ' from another thread race the window's painting.
        If InvokeRequired Then
            Invoke(New Action(Of Long)(AddressOf Downloader_FileDownloadSizeObtained), iFileSize)
            Exit Sub
        End If
        ' The bar's range is set in bytes, so AmountDownloadedChanged can put the byte count
        ' straight into Value.
        Me.codapuntate(puntatacorr).barra.Maximum = CInt(iFileSize)
        dimfile = iFileSize
        Me.stato.Text = "Download in corso..."
        status.Text = "Download in corso..."
        ' Timer1 drives ontimer, which turns the byte counts into the speed shown.
        Timer1.Start()
        cartelle.Enabled = False
        scaricacoda.Enabled = False
        pathchoose.Enabled = False
        annulla.Enabled = True
    End Sub

    Private Sub Downloader_FileDownloadComplete() Handles Downloader.FileDownloadComplete
        If InvokeRequired Then
            Invoke(New Action(AddressOf Downloader_FileDownloadComplete))
            Exit Sub
        End If
        Me.stato.Text = "Download completato."
        status.Text = "Dowload completato."
        Me.puntate.Enabled = True
        Me.programmi.Enabled = True
        cartelle.Enabled = True
        scaricacoda.Enabled = True
        pathchoose.Enabled = True
        Me.Timer1.Stop()
        ' Image 1 and green mark a finished row; orange is set when it starts, blue when it is
        ' queued and red on failure or abort.
        coda.Items(puntatacorr).BackColor = Color.LightGreen
        coda.Items(puntatacorr).ImageIndex = 1
    End Sub

    Private Sub Downloader_DownloadAborted() Handles Downloader.DownloadAborted
        If InvokeRequired Then
            Invoke(New Action(AddressOf Downloader_DownloadAborted))
            Exit Sub
        End If
        Me.stato.Text = "Download Annullato."
        ' The count check keeps coda.Items(puntatacorr) from being read when the queue has been
        ' emptied.
        If codapuntate.Count > 0 Then

            Me.puntate.Enabled = True
            Me.programmi.Enabled = True
            cartelle.Enabled = True
            annulla.Enabled = False
            coda.Items(puntatacorr).BackColor = Color.Red
            coda.Items(puntatacorr).ImageIndex = 4
        End If
        Me.Timer1.Stop()
    End Sub

    Private Sub Downloader_FileDownloadFailed() Handles Downloader.FileDownloadFailed
        If InvokeRequired Then
            Invoke(New Action(AddressOf Downloader_FileDownloadFailed))
            Exit Sub
        End If
        Me.status.Text = "ERRORE IN FASE DI DOWNLOAD! Controlla la connessione a Internet!"
        coda.Items(puntatacorr).BackColor = Color.Red
        coda.Items(puntatacorr).ImageIndex = 4
        Me.Timer1.Stop()
    End Sub

    Private Sub Downloader_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles Downloader.AmountDownloadedChanged
        If InvokeRequired Then
            Invoke(New Action(Of Long)(AddressOf Downloader_AmountDownloadedChanged), iNewProgress)
            Exit Sub
        End If
        ' The list hands back a copy of the structure, but barra is a reference to the same
        ' ProgressBar, so setting Value here updates the bar shown in the queue.
        codapuntate(puntatacorr).barra.Value = Convert.ToInt32(iNewProgress)
        ' Latest byte count, which ontimer compares with the previous tick.
        x = iNewProgress
        scaricacoda.Enabled = False
        Me.Text = WebFileDownloader.FormatFileSize(iNewProgress) & " / " & WebFileDownloader.FormatFileSize(Me.codapuntate(Me.puntatacorr).barra.Maximum)
        velocita.Text = WebFileDownloader.FormatFileSize(iNewProgress) & " di " & WebFileDownloader.FormatFileSize(Me.codapuntate(Me.puntatacorr).barra.Maximum) & " - " & speed.ToString & "KB/s"
    End Sub
    Private speed As Double = 1
    Private x As Long = 0
    Private x0 As Long = 0

    ''' <summary>
    ''' Speed is the byte difference since the last tick divided by 512 and floored: 102400 new
    ''' bytes give 200.
    ''' </summary>
    Private Sub ontimer() Handles Timer1.Tick
        speed = Math.Floor((x - x0) / 512)
        'scrritta per icona sulla barra delle applicazioni
        iconabarra.Text = "Reloadme! " & version & vbNewLine & (puntatacorr + 1).ToString & "/" & codapuntate.Count.ToString & " " & speed.ToString & "KB/s"
        ' The next tick then measures only the bytes received after this one.
        x0 = x
    End Sub

    Private Sub accoda_DoppioClick(ByVal sender As Object, ByVal e As EventArgs) Handles puntate.DoubleClick
        Dim item As oggettoincoda
        If puntate.Items.Count <> 0 AndAlso puntate.SelectedIndex >= 0 Then
            ' fatto is True at start and after a completed run, so the first episode added after a
            ' run replaces the finished queue.
            If fatto Then
                clearcoda()
                fatto = False
            End If
            ' The row is added first, because mettibarra takes the new row's bounds to place the
            ' bar.
            coda.Items.Add(puntate.SelectedItem.ToString)

            item.nome = Me.listapuntatericerca(puntate.SelectedIndex).nome
            item.prog = Me.listapuntatericerca(puntate.SelectedIndex).nomeprogramma
            item.id_programma = Me.listapuntatericerca(puntate.SelectedIndex).id_programma
            item.id_puntata = Me.listapuntatericerca(puntate.SelectedIndex).id_puntata

            ' Site program ids, 0 and above, resolve the MP3 link, and they do it here with one
            ' extra request. Feed episodes carry their url already, with id_programma -1.
            If item.id_programma >= 0 Then
                item.url = getmp3link(item.id_puntata)
                item.piclnk = "http://www.m2o.it/images/v3/m2o-logo.jpg"
            Else
                item.url = Me.listapuntatericerca(puntate.SelectedIndex).url
                item.piclnk = Me.listapuntatericerca(puntate.SelectedIndex).piclnk
            End If

            coda.Items(coda.Items.Count - 1).BackColor = Color.LightSkyBlue
            coda.Items(coda.Items.Count - 1).ImageIndex = 0
            ' Column 1 of the new row; barrefresh later assumes this column when widths change.
            item.barra = mettibarra(coda, coda.Items.Count - 1, 1)
            codapuntate.Add(item)
            codalabel.Text = codapuntate.Count.ToString & " Puntate in coda. Doppio click per rimuovere."
            ' Switches back from the completion icon Tscaricacoda sets.
            iconabarra.Icon = My.Resources.iconab
        End If
        Me.scaricacoda.Enabled = True
        ' With instant download on, a new queue starts at once; while a run is active the running
        ' loop fetches the new item itself.
        If scaricasubito.Checked Then
            If incorso = False Then
                scaricacoda_click()
            End If
        End If
    End Sub

    Private Sub elimina_doppioclick(ByVal sender As Object, ByVal e As EventArgs) Handles coda.DoubleClick
        If codapuntate.Count >= 0 Then
            If coda.SelectedIndices(0) > 0 Then
                ' codapuntate, and the path and index of a row already downloaded, are removed
                ' before coda.Items because SelectedIndices is read again at each step. Removing
                ' the row first would change the index read afterwards.
                codapuntate(coda.SelectedIndices(0)).barra.Visible = False
                codapuntate(coda.SelectedIndices(0)).barra.Dispose()
                codapuntate.RemoveAt(coda.SelectedIndices(0))
                ' Rows before puntatacorr already have a path. With puntatacorr 3 and row 1
                ' removed, path 1 goes, and puntatacorr becomes 2, still pointing at the same
                ' item.
                If coda.SelectedIndices(0) < puntatacorr Then
                    percorsifile.RemoveAt(coda.SelectedIndices(0))
                    puntatacorr = puntatacorr - 1
                End If
                coda.Items.RemoveAt(coda.SelectedIndices(0))
                codalabel.Text = codapuntate.Count.ToString & " Puntate in coda. Doppio click per rimuovere."
                If codapuntate.Count = 0 Then
                    scaricacoda.Enabled = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' After clearing, loading a saved queue is allowed again, since a running queue disables
    ''' carica.
    ''' </summary>
    Private Sub svuotacoda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles svuota.Click
        clearcoda()
        carica.Enabled = True
        codalabel.Text = codapuntate.Count.ToString & " Puntate in coda. Doppio click per rimuovere."
        scaricacoda.Enabled = False
    End Sub

    ''' <summary>
    ''' t runs Tscaricacoda and th runs t_palinsestoscan; both are aborted when the form closes.
    ''' </summary>
    Dim t As System.Threading.Thread
    Dim th As System.Threading.Thread

    ''' <summary>
    ''' Also called without arguments from accoda_DoppioClick when instant download is on.
    ''' </summary>
    Private Sub scaricacoda_click() Handles scaricacoda.Click
        ' A running queue also fetches what is queued meanwhile, and a second run would share its
        ' index.
        If incorso Then Exit Sub
        status.Text = "Download coda..."
        Me.codalabel.Text = "Doppio click per riprodurre il file."
        t = New System.Threading.Thread(AddressOf Tscaricacoda)
        t.Start()
        ' Loading a saved queue stays off until svuota empties the queue.
        carica.Enabled = False
    End Sub

    Private Sub Tscaricacoda()
        If codapuntate.Count = 0 Then
            Exit Sub
        End If
        Dim filepath As String = ""
        incorso = True
        svuota.Enabled = False
        ' Count is read on every pass, so episodes queued during a download are also fetched.
        ' puntatacorr keeps its value between runs and goes back to 0 when the loop completes or
        ' clearcoda empties the queue.
        Do While puntatacorr < codapuntate.Count

            Dim nome As String = codapuntate(puntatacorr).nome
            ' Characters Windows forbids in file names become underscores: "A/B: C?" gives "A_B_
            ' C_".
            nome = nome.Replace("/", "_")
            nome = nome.Replace("\", "_")
            nome = nome.Replace(":", "_")
            nome = nome.Replace("*", "_")
            nome = nome.Replace("?", "_")
            nome = nome.Replace("|", "_")
            nome = nome.Replace("""", "_")
            nome = nome.Replace("<", "_")
            nome = nome.Replace(">", "_")

            If cartelle.Checked Then
                ' The program name is cleaned separately by nomecartella, and each program gets
                ' its own subfolder.
                Dim cartella As String = nomecartella(codapuntate(puntatacorr).prog)
                If Not Directory.Exists(percorso & "\" & cartella) Then
                    Directory.CreateDirectory(percorso & "\" & cartella)
                End If
                filepath = percorso & "\" & cartella & "\" & nome & ".mp3"
            Else
                filepath = percorso & "\" & nome & ".mp3"
            End If
            corrente.Text = "Scaricamento di: " & codapuntate(puntatacorr).nome

            ' A new downloader per item; assigning the WithEvents field connects its events to
            ' this form's handlers.
            Downloader = New WebFileDownloader()

            Invoke(Sub() coda.Items(puntatacorr).BackColor = Color.Orange)
            Invoke(Sub() coda.Items(puntatacorr).ImageIndex = 1)
            ' percorsifile is indexed by queue position. play and the tagging below read it at
            ' puntatacorr, so one path is kept per item, in order: a cancelled run left its item's.
            If puntatacorr < Me.percorsifile.Count Then
                Me.percorsifile(puntatacorr) = filepath
            Else
                Me.percorsifile.Add(filepath)
            End If
            Dim fstream As FileStream
            ' FileMode.Create empties any existing file with the same name, so a repeated download
            ' overwrites it.
            fstream = New FileStream(Me.percorsifile(puntatacorr), FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)

            ' ID3 tags are written only when the download reports success, once the file is closed
            ' and all its bytes are on disk.
            If Downloader.DownloadFileWithProgress(Me.codapuntate(puntatacorr).url, fstream) Then
                fstream.Close()
                stato.Text = "Inserimento ID3..."
                If File.Exists(Me.percorsifile(puntatacorr)) Then
                    Try
                        Me.id3set(Me.percorsifile(puntatacorr), codapuntate(puntatacorr).prog, nome, codapuntate(puntatacorr).piclnk)
                        stato.Text = "Inserimento tag ID3... OK!"
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                        stato.Text = "Inserimento tag ID3... FALLITO!"
                    End Try
                Else
                    stato.Text = "Inserimento tag ID3... FALLITO!"
                End If
            End If
            ' Closing a FileStream again has no effect, so this covers the failed case without
            ' harming the successful one.
            fstream.Close()
            codalabel.Text = codapuntate.Count.ToString & " Puntate in coda. Doppio click per rimuovere."
            puntatacorr = puntatacorr + 1
            ' Leaves without the end-of-run steps when removals during a download put the index
            ' past the end of the queue.
            If puntatacorr > codapuntate.Count Then Exit Sub
        Loop
        ' Back to the head so the next run starts at the first item.
        puntatacorr = 0
        status.Text = "Dowload di tutte le puntate completato!"
        Me.Text = "Reloadme! " & version & " - Completato!"
        iconabarra.Icon = My.Resources.iconav
        iconabarra.Text = "Completato!"
        ' The balloon is a window, shown on the window's thread: under Mono, one shown from here
        ' waits for that thread, which can be waiting for this one.
        Invoke(Sub() iconabarra.ShowBalloonTip(4000, "ReloadMe!", "Download completati! Clicca per aprire la cartella.", ToolTipIcon.Info))
        annulla.Enabled = False
        scaricacoda.Enabled = False
        programmi.Enabled = True
        cartelle.Enabled = True
        pathchoose.Enabled = True
        svuota.Enabled = True
        codalabel.Text = codapuntate.Count.ToString & " Puntate in coda."
        ' fatto makes the next double click start a new queue, and incorso lets a new run start.
        fatto = True
        incorso = False
        ' Cleared so that annulla and the closing handlers find no downloader to abort.
        Downloader = Nothing

    End Sub

    ''' <summary>
    ''' Replaces every character that is invalid in a file name with an underscore. When only dots
    ''' and spaces are left, dots become underscores too, so ".." gives "__" and cannot name a
    ''' parent folder. Nothing or an empty name is returned unchanged.
    ''' </summary>
    Private Function nomecartella(ByVal nome As String) As String
        If String.IsNullOrEmpty(nome) Then
            Return nome
        End If
        For Each c As Char In Path.GetInvalidFileNameChars()
            nome = nome.Replace(c, "_"c)
        Next
        If nome.Trim().Trim("."c).Length = 0 Then
            nome = nome.Replace("."c, "_"c)
        End If
        Return nome
    End Function

    ''' <summary>
    ''' Writes ID3v2 frames into the downloaded file: TIT2 title from the episode name, TPE1 a fixed
    ''' artist, TALB the program name, plus the application version in TCOM and COMM. It then
    ''' downloads the cover from piclnk into a temporary file in the working directory. The bytes
    ''' are read back and stored as a picture frame of type 3, the front cover, before SaveId3
    ''' writes it all.
    ''' </summary>
    Private Sub id3set(ByVal file As String, ByVal artista As String, ByVal titolo As String, ByVal piclnk As String)
        Dim id3 As New ID3
        id3.Filename = file
        id3.set_TTAG("TIT2", titolo)
        id3.set_TTAG("TPE1", "M2O Reloaded")
        id3.set_TTAG("TALB", artista)
        id3.set_TTAG("TCOM", "Reloadme " & version)
        id3.set_TTAG("TCON", 0)
        id3.set_TTAG("COMM", "Reloadme" & version)
        id3.add_APIC()
        id3.set_PictureMIME(id3.Get_nbAPIC - 1, "image/jpeg")

        Dim filepath As String = "reloadmetempimg.jpg"

        Dim HttpWReq As System.Net.HttpWebRequest
        Dim HttpWResp As System.Net.HttpWebResponse

        HttpWReq = System.Net.WebRequest.Create(piclnk)
        ' A failed request throws here, before SaveId3; Tscaricacoda catches it, shows it and
        ' reports the tagging as failed.
        HttpWResp = HttpWReq.GetResponse

        Dim bmp As System.Drawing.Image
        If HttpWReq.HaveResponse Then
            If HttpWResp.StatusCode = Net.HttpStatusCode.OK Then
                bmp = System.Drawing.Image.FromStream(HttpWResp.GetResponseStream())
                bmp.Save(filepath)
            End If
        End If
        HttpWResp.Close()
        Dim s As String
        Dim ms As MemoryStream
        Try
            ' Space sizes the string to the file length, so FileGet reads the whole file into it
            ' one character per byte.
            s = Space(CInt(FileLen(filepath)))
            FileOpen(2, filepath, OpenMode.Binary, OpenAccess.Read)
            FileGet(2, s)
            FileClose(2)
            System.IO.File.Delete(filepath)
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' When the image cannot be read back, the call returns before saving, so the file
            ' keeps no new tags.
            Exit Sub
        End Try
        Dim b(Len(s)) As Byte
        Dim i As Integer
        ' Each character's code becomes one byte of the picture data for the MemoryStream.
        For i = 0 To Len(s) - 1
            b(i) = CByte(Asc(Mid$(s, i + 1, 1)))
        Next i
        ms = New MemoryStream(b)

        id3.set_PictureType(id3.Get_nbAPIC - 1, 3)
        id3.set_PictureData(id3.Get_nbAPIC - 1, s)
        id3.set_Picture(id3.Get_nbAPIC - 1, System.Drawing.Image.FromStream(ms))
        id3.set_PictureDescr(id3.Get_nbAPIC - 1, "m2o.it")
        id3.To_save = True
        id3.SaveId3()
    End Sub

    ''' <summary>
    ''' Stops only the current file; Annullatutto stops the queue thread.
    ''' </summary>
    Private Sub annulla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles annulla.Click
        If Not Downloader Is Nothing Then
            Downloader.Abort()
        End If
    End Sub

    Private Sub pathchoose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pathchoose.Click
        If scegli.ShowDialog = DialogResult.OK Then
            percorso = scegli.SelectedPath
            perc.Text = percorso
        End If
    End Sub

    ''' <summary>
    ''' Writes three lines per item (name, program and url), which carica reads back in the same
    ''' order. Ids and picture links are not saved. An empty queue returns early, so an earlier
    ''' queue.ini is kept.
    ''' </summary>
    Private Sub salva_Click(ByVal sender As Object, ByVal e As EventArgs) Handles salva.Click
        If codapuntate.Count = 0 Then
            Exit Sub
        End If
        Dim writer As StreamWriter = File.CreateText("queue.ini")
        Dim i As Integer
        For i = 0 To codapuntate.Count - 1
            writer.WriteLine(codapuntate(i).nome & vbNewLine & codapuntate(i).prog & vbNewLine & codapuntate(i).url)
        Next
        writer.Close()
        status.Text = "CODA SALVATA!"
    End Sub

    ''' <summary>
    ''' Replaces the current queue with the saved one; File.OpenText throws when queue.ini is
    ''' missing, and the message is shown instead.
    ''' </summary>
    Private Sub carica_Click(ByVal sender As Object, ByVal e As EventArgs) Handles carica.Click
        Dim reader As StreamReader
        Try
            reader = File.OpenText("queue.ini")
        Catch ex As Exception
            MsgBox("Devi prima salvare una coda!")
            Exit Sub
        End Try

        clearcoda()
        Do While Not (reader.EndOfStream)
            Dim item As New oggettoincoda
            item.nome = reader.ReadLine()
            item.prog = reader.ReadLine()
            item.url = reader.ReadLine()
            coda.Items.Add(item.nome)
            coda.Items(coda.Items.Count - 1).BackColor = Color.LightSkyBlue
            coda.Items(coda.Items.Count - 1).ImageIndex = 0
            ' Restored items have a url and the site's cover but no ids, and a new bar is created
            ' for each row.
            item.piclnk = "http://www.m2o.it/images/v3/m2o-logo.jpg"
            item.barra = mettibarra(coda, coda.Items.Count - 1, 1)
            codapuntate.Add(item)
            codalabel.Text = codapuntate.Count.ToString & " Puntate in coda. Doppio click per rimuovere."
            scaricacoda.Enabled = True
        Loop
        reader.Close()
        iconabarra.Icon = My.Resources.iconab
    End Sub
    Dim nascosta As Boolean = False

    Private Sub iconabarra_Click(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles iconabarra.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' nascosta is True while the window is hidden, and each left click toggles it.
            If nascosta = True Then
                Me.Show()
                nascosta = Not nascosta
            Else
                Me.Hide()
                nascosta = Not nascosta
            End If
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click opens the tray icon's context menu.
            iconabarra.ContextMenuStrip.Show()
        End If
    End Sub

    ''' <summary>
    ''' Clicking the completion balloon opens the download folder.
    ''' </summary>
    Private Sub balloon_click() Handles iconabarra.BalloonTipClicked
        System.Diagnostics.Process.Start("explorer.exe", percorso)
    End Sub

    Private Sub EsciToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EsciToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub cerca_click(ByVal sender As Object, ByVal e As EventArgs) Handles cerca.Click
        cerca.SelectAll()
    End Sub

    ''' <summary>
    ''' Rebuilds listapuntatericerca and puntate.Items together from a case-insensitive substring
    ''' match, so SelectedIndex keeps indexing the filtered list. Empty text matches every episode.
    ''' </summary>
    Private Sub cerca_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cerca.TextChanged
        puntate.Items.Clear()
        listapuntatericerca.Clear()

        For i As Integer = 0 To listapuntate.Count - 1
            If listapuntate(i).nome.ToLower.Contains(cerca.Text.ToLower) Then
                listapuntatericerca.Add(listapuntate(i))
                puntate.Items.Add(listapuntate(i).nome)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates a ProgressBar over one cell of a list view row and returns it for the caller to
    ''' keep. The left edge adds only the width of column ColumnIndex-1, which gives the cell's edge
    ''' for column 1, the index passed here.
    ''' </summary>
    Public Function mettibarra(ByRef pListView As ListView, ByVal ListViewItemIndex As Integer, _
ByVal ColumnIndex As Integer) As ProgressBar

        Dim barra As New ProgressBar
        Dim pRct As Rectangle

        ' get rectangle of a subitem by the specified index
        pRct = pListView.Items(ListViewItemIndex).Bounds
        pRct.Width = pListView.Columns(ColumnIndex).Width

        ' Get Left in case of a sub item index greater than zero
        If ColumnIndex > 0 Then
            pRct.X = pRct.X + pListView.Columns(ColumnIndex - 1).Width
        End If

        ' place progress bar in listview rectangle
        barra.Parent = pListView
        barra.SetBounds(pRct.X, pRct.Y, pRct.Width, pRct.Height)
        barra.Visible = True

        Return barra

    End Function
    ''' <summary>
    ''' Puts each bar back over column 1 of its row after a column is resized; this needs one bar
    ''' per row, in the same order as codapuntate.
    ''' </summary>
    Public Sub barrefresh() Handles coda.ColumnWidthChanged
        If codapuntate.Count > 0 Then
            Dim pRct As Rectangle
            Dim i As Integer
            For i = 0 To codapuntate.Count - 1
                pRct = coda.Items(i).Bounds
                pRct.Width = coda.Columns(1).Width
                pRct.X = pRct.X + coda.Columns(0).Width

                codapuntate(i).barra.SetBounds(pRct.X, pRct.Y, pRct.Width, pRct.Height)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The bars are child controls of coda, separate from its items, so they are hidden and
    ''' disposed before the lists are emptied.
    ''' </summary>
    Public Sub clearcoda()
        For Each item In codapuntate
            item.barra.Visible = False
            item.barra.Dispose()
        Next
        coda.Items.Clear()
        codapuntate.Clear()
        percorsifile.Clear()
        ' A run cancelled with Annulla tutto resumes at its index; a new queue starts at its head.
        puntatacorr = 0
    End Sub

    Private Sub play(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles coda.MouseClick
        ' Only clicks within 20 pixels of the row's left edge, the icon area, open the file.
        If (e.X < 20) Then
            Try
                ' Opens the saved file with its associated program; a row without a path or a
                ' missing file ends in the message.
                System.Diagnostics.Process.Start(Me.percorsifile(coda.SelectedIndices(0)))
            Catch ex As Exception
                MsgBox("File non trovato.", MsgBoxStyle.Exclamation)
            End Try
        End If
    End Sub
    Private Sub info_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles info.LinkClicked
        Dialog1.Show()
    End Sub

    ''' <summary>
    ''' Thread.Abort ends Tscaricacoda wherever it is, so its end-of-run steps never run; incorso
    ''' and svuota are reset here so that a new run or a clear is possible.
    ''' </summary>
    Private Sub Annullatutto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Annullatutto.Click
        If Not t Is Nothing Then
            t.Abort()
        End If
        incorso = False
        svuota.Enabled = True
    End Sub
End Class
