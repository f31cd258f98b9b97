Imports System.Text.RegularExpressions

''' <summary>
''' One test a job of the program, each driving a real ReloadMe form, then the branches the jobs
''' rest on.
''' </summary>
Public Class Lavori
    Private Const PRIMA As String = "http://download.m2o.it/reloaded/1301.mp3"

    ''' <summary>
    ''' The MP3 address of Alpha's first episode. Sito builds the same silent frames on every
    ''' request, so tests fetch it again with WebClient to compare the saved audio with what was
    ''' sent.
    ''' </summary>
    Private Shared Function Coda(ByVal f As ReloadMe.ReloadMe) As Object
        Return Campo(f, "codapuntate")
    End Function

    ''' <summary>
    ''' Samples the single pixel at (8, 8) of the icon's bitmap, so the tray icon's state is told by
    ''' its colour alone.
    ''' </summary>
    Private Shared Function Colore(ByVal i As Icon) As Color
        Return i.ToBitmap().GetPixel(8, 8)
    End Function

    <Fact>
    Public Sub Avvio_apre_la_finestra_principale()
        Prepara()
        Impostazioni.path = Environment.CurrentDirectory
        Impostazioni.usedir = False
        Impostazioni.firstrun = True
        ' Running the real application object starts the program as it would start normally, with
        ' its startup form and its own message loop.
        Dim app = ReloadMe.My.MyProject.Application
        Dim f As ReloadMe.ReloadMe = Nothing
        Dim errore As Exception = Nothing
        ' app.Run blocks until the main form closes, so every check happens in this tick, inside
        ' that loop. A failure is kept in errore and rethrown after Run returns.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               ' MainForm is read through its getter by reflection, because Chiama
                               ' searches non-public members as well.
                               f = Chiama(app, "get_MainForm")
                               ' The tick polls every 200 ms and does nothing until the startup
                               ' scan has set the status to PRONTO.
                               If f.status.Text <> "PRONTO" Then Exit Sub
                               t.Stop()
                               Try
                                   Assert.Same(ReloadMe.My.MyProject.Forms.ReloadMe, f)
                                   Assert.Equal("ReloadMe! 2.5.8", f.Text)
                                   Assert.Equal(6, f.ImageList1.Images.Count)
                                   ' Dialog1's Label2 is already filled at startup, before the
                                   ' info link is ever clicked.
                                   Assert.Equal("ReloadMe! 2.5.8", ReloadMe.My.MyProject.Forms.Dialog1.Label2.Text)
                                   Assert.Equal(Color.FromArgb(0, 0, 255), Colore(f.iconabarra.Icon))
                                   Assert.False(f.cartelle.Checked)
                                   Assert.True(f.memorizza.Checked)
                                   Assert.Equal(Environment.CurrentDirectory, f.perc.Text)
                                   ' The first start clears firstrun, so a later start doesn't
                                   ' take the first-run path again.
                                   Assert.False(Impostazioni.firstrun)
                               Catch ex As Exception
                                   errore = ex
                               End Try
                               f.Close()
                           End Sub
        t.Start()
        app.Run(New String() {})
        If errore IsNot Nothing Then Throw errore
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub ID3_scrive_i_frame_e_la_copertina()
        Prepara()
        Dim mp3 As String = Path.GetFullPath("prova.mp3")
        ' The request goes through the proxy that Prepara set, so the bytes come from the local
        ' Sito.
        Dim audio As Byte() = New WebClient().DownloadData(PRIMA)
        File.WriteAllBytes(mp3, audio)
        ' A 16x16 cover with one red pixel, saved as JPEG, gives a small picture whose exact bytes
        ' can be compared later.
        Using b As New Bitmap(16, 16)
            b.SetPixel(3, 3, Color.Red)
            b.Save("copertina.jpg", Imaging.ImageFormat.Jpeg)
        End Using
        ' id3set's own sequence, with the cover read as it reads it: one character a byte.
        Dim s As String = Space(CInt(FileLen("copertina.jpg")))
        ' FileGet fills a string as long as the file, which is why s is first made of FileLen
        ' spaces.
        FileOpen(2, "copertina.jpg", OpenMode.Binary, OpenAccess.Read)
        FileGet(2, s)
        FileClose(2)
        Dim id3 As New ReloadMe.ID3
        id3.Filename = mp3
        id3.set_TTAG("TIT2", "Titolo")
        id3.set_TTAG("TPE1", "M2O Reloaded")
        id3.set_TTAG("TALB", "Programma")
        id3.set_TTAG("TCOM", "Reloadme 2.5.8")
        ' The integer 0 becomes the text "0" through VB's implicit conversion to String.
        id3.set_TTAG("TCON", 0)
        id3.set_TTAG("COMM", "Reloadme2.5.8")
        id3.add_APIC()
        id3.set_PictureMIME(id3.Get_nbAPIC - 1, "image/jpeg")
        id3.set_PictureType(id3.Get_nbAPIC - 1, 3)
        id3.set_PictureData(id3.Get_nbAPIC - 1, s)
        id3.set_Picture(id3.Get_nbAPIC - 1, Image.FromFile("copertina.jpg"))
        id3.set_PictureDescr(id3.Get_nbAPIC - 1, "m2o.it")
        ' SaveId3 returns at once unless To_save is True.
        id3.To_save = True
        id3.SaveId3()

        ' A fresh ID3 object is used so the frames checked come from the file, not from the
        ' writer's dictionary.
        Dim letto As New ReloadMe.ID3 With {.Filename = mp3}
        letto.GetId3()
        Assert.Equal("Titolo", letto.GetTitle())
        Assert.Equal("M2O Reloaded", letto.GetArtist())
        ' Version is "2." followed by the tag's version number, so this expects TagLib to have
        ' written an ID3v2.3 tag.
        Assert.Equal("2.3", letto.Version())
        Using t As TagLib.File = TagLib.File.Create(mp3)
            Assert.Equal("Programma", t.Tag.Album)
            Assert.Equal("Reloadme2.5.8", t.Tag.Comment)
            Dim p As TagLib.IPicture = Assert.Single(t.Tag.Pictures)
            Assert.Equal(TagLib.PictureType.FrontCover, p.Type)
            Assert.Equal("image/jpeg", p.MimeType)
            Assert.Equal(File.ReadAllBytes("copertina.jpg"), p.Data.Data)
            ' The audio begins at InvariantStartPosition, after the tag. Matching the bytes from
            ' there shows the tag was put in front without altering the audio.
            Assert.Equal(audio, File.ReadAllBytes(mp3).Skip(CInt(t.InvariantStartPosition)).Take(audio.Length))
        End Using
    End Sub

    <Fact>
    Public Sub Scansione_elenca_i_programmi_del_sito()
        Dim f = Nuovo()
        ' Shows found on the site carry a leading asterisk. Only those are compared here, in the
        ' order the list holds them.
        Assert.Equal({"* Zeta Radio", "* Alpha", "* Beta Mix", "* Gamma"}, f.programmi.Items.Cast(Of String).Where(Function(x) x.StartsWith("*")))
        f.Close()
    End Sub

    <Fact>
    Public Sub Vecchio_palinsesto_data_e_programmi()
        Dim f = Nuovo()
        Assert.Equal("14/12/2026", f.datapal.Text)
        ' The old schedule's shows follow the four site shows, hence Skip(4).
        Assert.Equal({"Vecchio Delta", "Vecchio Epsilon"}, f.programmi.Items.Cast(Of String).Skip(4))
        f.Close()
    End Sub

    <Fact>
    Public Sub Avviso_di_una_nuova_versione()
        Dim f = Nuovo()
        ' update is switched on only after the scan, so the version check runs just through the
        ' explicit call below.
        Impostazioni.update = True
        ' Apri puts a script named after this link target in a folder at the front of PATH. Its
        ' marker file appears only once the update window's link has started it.
        Dim aperto As String = Apri("http:/updates.example/download.php")
        Dim testo As String = Nothing
        ' controllapalinsesto_OLD opens updatenotify modally. The timer inside Rispondi reads its
        ' text, clicks the link through its private handler, then presses the accept button to
        ' close it.
        Rispondi(Sub() f.controllapalinsesto_OLD(), Sub(m)
                                                        testo = m.Controls("updtext").Text
                                                        Chiama(m, "LinkLabel1_LinkClicked", Nothing, Nothing)
                                                        CType(m.AcceptButton, Button).PerformClick()
                                                    End Sub)
        Assert.Contains("In uso: 2.5.8" & vbNewLine & "Nuova: 2.6.0", testo)
        Assert.False(ReloadMe.My.MyProject.Forms.updatenotify.Visible)
        ' The script runs as a separate process, so its marker file is awaited rather than checked
        ' at once.
        Attendi(Function() File.Exists(aperto))
        f.Close()
    End Sub

    <Fact>
    Public Sub Puntate_di_un_programma_del_sito()
        Dim f = Nuovo()
        Scegli(f, "* Alpha")
        ' Scegli returns once the picture is set, by which time the episode list and the count in
        ' Label4 are filled.
        Assert.Equal({"Alpha del 1 dicembre", "Alpha del 8 dicembre"}, f.puntate.Items.Cast(Of String))
        Assert.StartsWith("2 puntate disponibili.", f.Label4.Text)
        Assert.Equal("http://www.m2o.it/images/v3/m2o-logo.jpg", f.immagine.ImageLocation)
        f.Close()
    End Sub

    <Fact>
    Public Sub Puntate_di_un_programma_del_vecchio_palinsesto()
        Dim f = Nuovo()
        Scegli(f, "Vecchio Delta")
        Assert.Equal({"Delta numero uno", "Delta numero due"}, f.puntate.Items.Cast(Of String))
        Assert.StartsWith("2 puntate disponibili.", f.Label4.Text)
        ' An old-schedule show takes its picture address from its feed's image entry.
        Assert.Equal("http://palinsesto.example/img/delta.jpg", f.immagine.ImageLocation)
        ' A picture that can't be reached gives way to the placeholder.
        Scegli(f, "Vecchio Epsilon")
        Assert.Equal("http://palinsesto.example/0.jpg", f.immagine.ImageLocation)
        f.Close()
    End Sub

    <Fact>
    Public Sub Accodare_una_puntata()
        Dim f = Nuovo()
        ' Rows from site shows and from the old schedule share one queue, indexed in the order
        ' they were queued.
        Accoda(f, "* Alpha", 0)
        Accoda(f, "* Gamma", 0)
        Accoda(f, "Vecchio Delta", 1)
        Assert.Equal(PRIMA, Coda(f)(0).url)
        Assert.Equal("http://download.m2o.it/reloaded/11201.mp3", Coda(f)(1).url)
        Assert.Equal("http://palinsesto.example/mp3/delta2.mp3", Coda(f)(2).url)
        Assert.Equal("Vecchio Delta", Coda(f)(2).prog)
        ' A row that waits in the queue is coloured LightSkyBlue and has its own progress bar
        ' shown.
        Assert.Equal(Color.LightSkyBlue, f.coda.Items(2).BackColor)
        Assert.True(Coda(f)(2).barra.Visible)
        Assert.True(f.scaricacoda.Enabled)
        f.Close()
    End Sub

    <Fact>
    Public Sub Scaricare_una_puntata_del_programma_con_id_0()
        Dim f = Nuovo()
        ' A show whose id is 0 still yields an episode address, and its download ends with a green
        ' row.
        Accoda(f, "* Zeta Radio", 0)
        Assert.Equal("http://download.m2o.it/reloaded/1.mp3", Coda(f)(0).url)
        Scarica(f)
        Assert.Equal(Color.LightGreen, f.coda.Items(0).BackColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub Scaricare_la_coda()
        Dim f = Nuovo()
        Accoda(f, "* Gamma", 0)
        Accoda(f, "* Alpha", 1)
        ' With "scarica subito", queuing starts the download of the whole queue. A longer file of
        ' the same name is replaced.
        Dim mp3 As String = Path.Combine("Alpha", "Alpha del 1 dicembre.mp3")
        Directory.CreateDirectory("Alpha")
        File.WriteAllBytes(mp3, New Byte(2000000) {})
        f.scaricasubito.Checked = True
        ' With scaricasubito checked, this queuing starts the run, so the three episodes download
        ' without a click on scarica coda.
        Accoda(f, "* Alpha", 0)
        Completato(f)
        Assert.Equal("Reloadme! 2.5.8 - Completato!", f.Text)
        Assert.Equal("Dowload di tutte le puntate completato!", f.status.Text)
        Assert.All(f.coda.Items.Cast(Of ListViewItem), Sub(r) Assert.Equal(Color.LightGreen, r.BackColor))
        Assert.True(File.Exists(Path.Combine("Gamma", "Gamma del 5 dicembre.mp3")))
        ' At the end of a run the tray icon turns green.
        Assert.Equal(Color.FromArgb(0, 160, 0), Colore(f.iconabarra.Icon))
        Dim inviato As Byte() = New WebClient().DownloadData(PRIMA)
        Using t As TagLib.File = TagLib.File.Create(mp3)
            Assert.Equal("Alpha del 1 dicembre", t.Tag.Title)
            Assert.Equal("Alpha", t.Tag.Album)
            Assert.Equal(TagLib.PictureType.FrontCover, Assert.Single(t.Tag.Pictures).Type)
            Assert.Equal(inviato, File.ReadAllBytes(mp3).Skip(CInt(t.InvariantStartPosition)).Take(inviato.Length))
            ' The span between the invariant positions has exactly the sent length, so the audio
            ' has neither old bytes after it nor missing bytes.
            Assert.Equal(inviato.Length, t.InvariantEndPosition - t.InvariantStartPosition)
        End Using
        f.Close()
    End Sub

    <Fact>
    Public Sub Un_mp3_che_manca_fa_fallire_la_sua_riga()
        Dim f = Nuovo()
        ' Every status text is kept because the error message is overwritten by later status text
        ' before the run ends.
        Dim stati As New Concurrent.ConcurrentQueue(Of String)
        AddHandler f.status.TextChanged, Sub() stati.Enqueue(f.status.Text)
        ' queue.ini holds three lines per row: title, show and address. Sito answers this address
        ' with 404.
        File.WriteAllLines("queue.ini", {"Persa", "Alpha", "http://download.m2o.it/reloaded/9.mp3"})
        f.carica.PerformClick()
        Scarica(f)
        Assert.Equal(Color.Red, f.coda.Items(0).BackColor)
        Assert.Contains("ERRORE IN FASE DI DOWNLOAD! Controlla la connessione a Internet!", stati)
        f.Close()
    End Sub

    ''' <summary>
    ''' Queues the longest episode and starts it, returning once its bytes arrive.
    ''' </summary>
    Private Shared Function Lungo() As ReloadMe.ReloadMe
        Dim f = Nuovo()
        ' The first episode of Beta Mix is the longest, so its download lasts long enough to be
        ' cancelled or watched.
        Accoda(f, "* Beta Mix", 0)
        f.scaricacoda.PerformClick()
        ' The private field x is read by reflection and compared late-bound. The wait ends once it
        ' rises above 0.
        Attendi(Function() Campo(f, "x") > 0)
        Return f
    End Function

    <Fact>
    Public Sub Annullare_il_download()
        Dim f = Lungo()
        ' Cancelling turns the row red at once, before the queue's thread has ended.
        f.annulla.PerformClick()
        Assert.Equal(Color.Red, f.coda.Items(0).BackColor)
        Completato(f)
        ' No tags go into the part that was downloaded.
        Assert.Equal("Download Annullato.", f.stato.Text)
        Assert.Equal(Color.Red, f.coda.Items(0).BackColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub Annullare_tutto()
        Dim f = Nuovo()
        Accoda(f, "* Alpha", 0)
        Accoda(f, "* Beta Mix", 0)
        f.scaricacoda.PerformClick()
        ' Orange marks the row being downloaded. Once row 1 turns orange, row 0 is already done.
        Attendi(Function() f.coda.Items(1).BackColor = Color.Orange)
        Dim t As Threading.Thread = Campo(f, "t")
        ' While the queue runs, "scarica coda" starts no second run.
        Accoda(f, "* Gamma", 0)
        f.scaricacoda.PerformClick()
        Assert.Same(t, Campo(f, "t"))
        ' svuota stays disabled while the run's thread is alive.
        Assert.False(f.svuota.Enabled)
        f.Annullatutto.PerformClick()
        ' Annullatutto ends the run's thread, after which svuota is enabled again.
        Attendi(Function() Not t.IsAlive)
        Assert.True(f.svuota.Enabled)
        ' A new queue starts at its first episode.
        f.svuota.PerformClick()
        Accoda(f, "* Gamma", 0)
        Scarica(f)
        Assert.Equal(Color.LightGreen, f.coda.Items(0).BackColor)
        f.Close()
    End Sub

    <Fact>
    Public Sub Scaricare_dopo_aver_annullato_tutto_due_volte()
        Dim f = Nuovo()
        f.scaricasubito.Checked = True
        Dim tutto = Sub()
                        ' The downloader is read through its getter by reflection. Waiting until
                        ' it exists and runs makes Annullatutto hit an active download.
                        Attendi(Function() Chiama(f, "get_Downloader") IsNot Nothing AndAlso Chiama(f, "get_Downloader").IsRunning())
                        f.Annullatutto.PerformClick()
                        Attendi(Function() Not CType(Campo(f, "t"), Threading.Thread).IsAlive)
                    End Sub
        ' Each queuing starts the queue again at the cancelled episode.
        Accoda(f, "* Zeta Radio", 0)
        tutto()
        Accoda(f, "* Alpha", 0)
        tutto()
        Accoda(f, "* Alpha", 1)
        Completato(f)
        ' Each of the three episodes, including the two that were cancelled, ends up downloaded
        ' and tagged, with its title equal to its file name.
        For Each mp3 As String In {Path.Combine("Zeta Radio", "Zeta della sera.mp3"), Path.Combine("Alpha", "Alpha del 1 dicembre.mp3"), Path.Combine("Alpha", "Alpha del 8 dicembre.mp3")}
            Using t As TagLib.File = TagLib.File.Create(mp3)
                Assert.Equal(Path.GetFileNameWithoutExtension(mp3), t.Tag.Title)
            End Using
        Next
        f.Close()
    End Sub

    <Fact>
    Public Sub Velocita_nella_barra_delle_applicazioni()
        Dim f = Lungo()
        ' The tray tooltip shows the program's name on one line, then the episode's position in
        ' the queue and its speed in KB/s.
        Attendi(Function() Regex.IsMatch(f.iconabarra.Text, "^Reloadme! 2\.5\.8\r?\n1/1 \d+KB/s$"))
        f.annulla.PerformClick()
        ' Waiting for the run to end keeps its thread from outliving the form.
        Completato(f)
        f.Close()
    End Sub

    <Fact>
    Public Sub Cercare_tra_le_puntate()
        Dim f = Nuovo()
        Scegli(f, "* Alpha")
        ' The filter ignores case: "8 DIC" keeps only the episode whose title has "8 dicembre".
        f.cerca.Text = "8 DIC"
        Assert.Equal({"Alpha del 8 dicembre"}, f.puntate.Items.Cast(Of String))
        f.puntate.SelectedIndex = 0
        Chiama(f, "accoda_DoppioClick", f.puntate, EventArgs.Empty)
        ' Index 0 of the filtered list maps to the second episode, not to the first of the full
        ' list.
        Assert.Equal("http://download.m2o.it/reloaded/1302.mp3", Coda(f)(0).url)
        Chiama(f, "cerca_click", f.cerca, EventArgs.Empty)
        Assert.Equal("8 DIC", f.cerca.SelectedText)
        f.cerca.Text = ""
        Assert.Equal(2, f.puntate.Items.Count)
        f.Close()
    End Sub

    <Fact>
    Public Sub Rimuovere_una_puntata_dalla_coda()
        Dim f = Nuovo()
        Accoda(f, "* Alpha", 0)
        Accoda(f, "* Alpha", 1)
        Dim barra As ProgressBar = Coda(f)(1).barra
        ' The first row stays.
        f.coda.Items(0).Selected = True
        ' Removing the first row is refused, so the count stays at 2.
        Chiama(f, "elimina_doppioclick", f.coda, EventArgs.Empty)
        Assert.Equal(2, f.coda.Items.Count)
        f.coda.Items(1).Selected = True
        Chiama(f, "elimina_doppioclick", f.coda, EventArgs.Empty)
        Assert.Equal(1, f.coda.Items.Count)
        Assert.Equal(PRIMA, Assert.Single(Coda(f)).url)
        ' A removed row's progress bar is disposed along with it.
        Assert.True(barra.IsDisposed)
        ' A downloaded row removed during the download of a later one.
        Accoda(f, "* Alpha", 1)
        Accoda(f, "* Beta Mix", 0)
        Accoda(f, "* Gamma", 0)
        f.scaricacoda.PerformClick()
        ' Row 2 is Beta Mix, so rows 0 and 1 are already downloaded when row 1 is removed.
        Attendi(Function() f.coda.Items(2).BackColor = Color.Orange)
        f.coda.Items(1).Selected = True
        Chiama(f, "elimina_doppioclick", f.coda, EventArgs.Empty)
        ' annulla stops only the current episode, and the run then goes on to Gamma.
        f.annulla.PerformClick()
        Completato(f)
        Assert.Equal({Color.LightGreen, Color.Red, Color.LightGreen}, f.coda.Items.Cast(Of ListViewItem).Select(Function(r) r.BackColor))
        ' percorsifile keeps one path per remaining row, in row order, without the removed row's
        ' path.
        Assert.Equal({"Alpha del 1 dicembre", "Beta Mix maratona", "Gamma del 5 dicembre"}, CType(Campo(f, "percorsifile"), List(Of String)).Select(Function(p) Path.GetFileNameWithoutExtension(p)))
        f.Close()
    End Sub

    <Fact>
    Public Sub Svuotare_la_coda()
        Dim f = Nuovo()
        Accoda(f, "* Alpha", 0)
        Dim barra As ProgressBar = Coda(f)(0).barra
        f.svuota.PerformClick()
        Assert.Equal(0, f.coda.Items.Count)
        Assert.Empty(Coda(f))
        Assert.True(barra.IsDisposed)
        f.Close()
    End Sub

    <Fact>
    Public Sub Scegliere_e_ricordare_la_cartella()
        Dim f = Nuovo()
        Dim prima As String = f.perc.Text
        f.scegli.SelectedPath = Directory.CreateDirectory("scelta").FullName
        ' The folder dialog is modal. Setting its DialogResult closes it, and only OK copies
        ' SelectedPath into perc.
        Rispondi(Sub() f.pathchoose.PerformClick(), Sub(m) m.DialogResult = DialogResult.Cancel)
        Assert.Equal(prima, f.perc.Text)
        Rispondi(Sub() f.pathchoose.PerformClick(), Sub(m) m.DialogResult = DialogResult.OK)
        Assert.Equal(f.scegli.SelectedPath, f.perc.Text)
        ' With cartelle unchecked, the file goes straight into the chosen folder, not into a
        ' folder named after the show.
        f.cartelle.Checked = False
        Accoda(f, "Vecchio Delta", 0)
        Scarica(f)
        Assert.True(File.Exists(Path.Combine("scelta", "Delta numero uno.mp3")))
        f.memorizza.Checked = True
        f.Close()
        ' Nuovo(False) keeps the remembered path, so the new form starts on the folder the closed
        ' one saved.
        Dim g = Nuovo(False)
        Assert.Equal(f.perc.Text, g.perc.Text)
        ' Closing with memorizza unchecked clears the remembered path.
        g.memorizza.Checked = False
        g.Close()
        Assert.Equal("", Impostazioni.path)
    End Sub

    <Fact>
    Public Sub Salvare_e_caricare_la_coda()
        Dim f = Nuovo()
        Accoda(f, "* Alpha", 0)
        Accoda(f, "Vecchio Delta", 1)
        f.salva.PerformClick()
        ' Each queued row is saved as three lines: title, show and address.
        Assert.Equal({"Alpha del 1 dicembre", "Alpha", PRIMA, "Delta numero due", "Vecchio Delta", "http://palinsesto.example/mp3/delta2.mp3"}, File.ReadAllLines("queue.ini"))
        f.svuota.PerformClick()
        f.carica.PerformClick()
        Assert.Equal({"Alpha del 1 dicembre", "Delta numero due"}, f.coda.Items.Cast(Of ListViewItem).Select(Function(r) r.Text))
        ' Rows loaded from queue.ini get visible progress bars, as rows queued by hand do.
        Assert.True(Coda(f)(0).barra.Visible And Coda(f)(1).barra.Visible)
        File.Delete("queue.ini")
        ' With no queue.ini, carica shows a message box instead of loading anything.
        Assert.Equal("Devi prima salvare una coda!", Messaggio(Sub() f.carica.PerformClick()))
        f.Close()
    End Sub

    <Fact>
    Public Sub Scaricare_una_coda_caricata()
        Dim f = Nuovo()
        File.WriteAllLines("queue.ini", {"Alpha del 1 dicembre", "Alpha", PRIMA})
        f.carica.PerformClick()
        Scarica(f)
        Using t As TagLib.File = TagLib.File.Create(Path.Combine("Alpha", "Alpha del 1 dicembre.mp3"))
            Assert.Equal("Alpha del 1 dicembre", t.Tag.Title)
            ' A queue loaded from file is still tagged with a cover, as in a normal download.
            Assert.Single(t.Tag.Pictures)
        End Using
        f.Close()
    End Sub

    <Fact>
    Public Sub Chiudere_salva_impostazioni_e_coda()
        Dim f = Nuovo()
        Accoda(f, "Vecchio Delta", 0)
        f.cartelle.Checked = False
        f.controllaagg.Checked = True
        f.scaricasubito.Checked = True
        f.saveonexit.Checked = True
        ' Closing writes the checkboxes into the settings and, with saveonexit checked, the queue
        ' into queue.ini.
        f.Close()
        Assert.False(Impostazioni.usedir)
        Assert.True(Impostazioni.update)
        Assert.True(Impostazioni.instantdnl)
        Assert.True(Impostazioni.saveonxit)
        Assert.Equal({"Delta numero uno", "Vecchio Delta", "http://palinsesto.example/mp3/delta1.mp3"}, File.ReadAllLines("queue.ini"))
    End Sub

    <Fact>
    Public Sub Riprodurre_un_file_scaricato()
        Dim f = Nuovo()
        Accoda(f, "Vecchio Delta", 0)
        Scarica(f)
        ' The downloaded file becomes a program that tells it was opened.
        Dim aperto As String = Programma(Path.GetFullPath(Path.Combine("Vecchio Delta", "Delta numero uno.mp3")))
        f.coda.Items(0).Selected = True
        ' A left click at (5, 5) inside the selected row is passed straight to the private play
        ' handler.
        Dim icona As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
        Chiama(f, "play", f.coda, icona)
        Attendi(Function() File.Exists(aperto))
        ' A new queue has no file yet.
        Accoda(f, "Vecchio Delta", 1)
        f.coda.Items(0).Selected = True
        Assert.Equal("File non trovato.", Messaggio(Sub() Chiama(f, "play", f.coda, icona)))
        f.Close()
    End Sub

    <Fact>
    Public Sub Icona_nella_barra_delle_applicazioni()
        Dim f = Nuovo()
        ' OnMouseUp is raised on the tray icon by reflection, with the button given.
        Dim clic = Sub(b As MouseButtons) Chiama(f.iconabarra, "OnMouseUp", New MouseEventArgs(b, 1, 0, 0, 0))
        ' Each left click toggles the main window between hidden and shown.
        clic(MouseButtons.Left)
        Assert.False(f.Visible)
        clic(MouseButtons.Left)
        Assert.True(f.Visible)
        clic(MouseButtons.Right)
        Assert.True(f.ContextMenuStrip1.Visible)
        Dim aperto As String = Apri("explorer.exe")
        ' Clicking the balloon opens the current folder through explorer.exe, which here is the
        ' script that Apri made.
        Chiama(f.iconabarra, "OnBalloonTipClicked", EventArgs.Empty)
        Attendi(Function() File.Exists(aperto))
        Assert.Contains(Environment.CurrentDirectory, File.ReadAllText(aperto))
        ' The menu's exit item closes and disposes the form.
        f.EsciToolStripMenuItem.PerformClick()
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub Informazioni_sul_programma()
        Dim f = Nuovo()
        Dim info = Sub() Chiama(f, "info_LinkClicked", f.info, Nothing)
        info()
        Dim d = ReloadMe.My.MyProject.Forms.Dialog1
        Assert.True(d.Visible)
        Assert.Equal("ReloadMe! 2.5.8", d.Label2.Text)
        ' OK closes the dialog, and closing hides it rather than disposing it.
        d.OK_Button.PerformClick()
        Assert.False(d.Visible)
        info()
        ' The default Dialog1 instance is still the same form, so Label2 keeps the text it got at
        ' startup.
        Assert.Equal("ReloadMe! 2.5.8", ReloadMe.My.MyProject.Forms.Dialog1.Label2.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub Le_barre_seguono_le_colonne()
        Dim f = Nuovo()
        Accoda(f, "* Alpha", 0)
        Accoda(f, "* Alpha", 1)
        ' Each bar sits in the column after puntat. Widening puntat to 300 moves every bar to its
        ' row's X plus 300.
        f.puntat.Width = 300
        For i As Integer = 0 To 1
            Dim barra As ProgressBar = Coda(f)(i).barra
            Assert.Equal(f.coda.Items(i).Bounds.X + 300, barra.Left)
            ' A bar's width follows the stat column.
            Assert.Equal(f.stat.Width, barra.Width)
        Next
        f.Close()
    End Sub
End Class
