Imports System.Reflection

''' <summary>
''' What the tests share: a ReloadMe form loaded in a folder of its own against a stand-in site of
''' its own, its private handlers and fields, waits, and answers to the windows it opens.
''' </summary>
Public Module Aiuto
    Friend ReadOnly Impostazioni As ReloadMe.My.MySettings = ReloadMe.My.MySettings.Default

    ''' <summary>
    ''' Makes a new folder the current one and points the requests at a new stand-in site, so a
    ''' connection that a test leaves open stays with its own site.
    ''' </summary>
    Public Sub Prepara()
        Dim cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(cartella)
        Environment.CurrentDirectory = cartella
        Dim libera As New Sockets.TcpListener(IPAddress.Loopback, 0)
        libera.Start()
        Dim porta As Integer = CType(libera.LocalEndpoint, IPEndPoint).Port
        libera.Stop()
        Dim sito As New Sito.Sito(Path.Combine(Path.GetDirectoryName(GetType(Sito.Sito).Assembly.Location), "sito.txt"))
        sito.Avvia(porta)
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", porta)
        Impostazioni.update = False
        Impostazioni.instantdnl = False
        Impostazioni.usedir = True
    End Sub

    ''' <summary>
    ''' A form shown once its scan is over. With azzera, no folder is remembered.
    ''' </summary>
    Public Function Nuovo(Optional ByVal azzera As Boolean = True) As ReloadMe.ReloadMe
        Prepara()
        If azzera Then Impostazioni.path = ""
        Dim f As New ReloadMe.ReloadMe
        f.Show()
        Attendi(Function() f.status.Text = "PRONTO")
        Return f
    End Function

    ''' <summary>
    ''' Waits for fatto, running the window's loop, which also runs what other threads Invoke.
    ''' </summary>
    Public Sub Attendi(ByVal fatto As Func(Of Boolean))
        Dim limite As Date = Date.Now.AddSeconds(60)
        Do Until fatto()
            Assert.True(Date.Now < limite, "Tempo scaduto")
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
    End Sub

    Public Function Chiama(ByVal o As Object, ByVal nome As String, ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(nome, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(o, args)
    End Function

    Public Function Campo(ByVal o As Object, ByVal nome As String) As Object
        Return o.GetType().GetField(nome, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(o)
    End Function

    ''' <summary>
    ''' Selects the show and waits, as a user would, until the window shows its picture.
    ''' </summary>
    Public Sub Scegli(ByVal f As ReloadMe.ReloadMe, ByVal programma As String)
        f.programmi.SelectedItem = programma
        Attendi(Function() f.immagine.Image IsNot Nothing)
    End Sub

    ''' <summary>
    ''' Selects the show and double-clicks its episode n.
    ''' </summary>
    Public Sub Accoda(ByVal f As ReloadMe.ReloadMe, ByVal programma As String, ByVal n As Integer)
        Scegli(f, programma)
        f.puntate.SelectedIndex = n
        Chiama(f, "accoda_DoppioClick", f.puntate, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Clicks "scarica coda" and waits for the whole queue.
    ''' </summary>
    Public Sub Scarica(ByVal f As ReloadMe.ReloadMe)
        f.scaricacoda.PerformClick()
        Completato(f)
    End Sub

    ''' <summary>
    ''' Waits for the end of the queue's run: its title, then its thread.
    ''' </summary>
    Public Sub Completato(ByVal f As ReloadMe.ReloadMe)
        Attendi(Function() f.Text.EndsWith("Completato!") AndAlso Not CType(Campo(f, "t"), Threading.Thread).IsAlive)
    End Sub

    ''' <summary>
    ''' Runs azione, which opens a modal window, and answers that window from a timer.
    ''' </summary>
    Public Sub Rispondi(ByVal azione As Action, ByVal risposta As Action(Of Form))
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim m As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal)
                               If m IsNot Nothing Then
                                   t.Stop()
                                   risposta(m)
                               End If
                           End Sub
        t.Start()
        azione()
        t.Dispose()
    End Sub

    ''' <summary>
    ''' The text of the message box that azione opens, which is closed.
    ''' </summary>
    Public Function Messaggio(ByVal azione As Action) As String
        Dim testo As String = Nothing
        Rispondi(azione, Sub(m)
                             testo = Campo(m, "msgbox_text")
                             m.Close()
                         End Sub)
        Return testo
    End Function

    ''' <summary>
    ''' The desktop's opener is missing here, and Process.Start runs a program by the name it is
    ''' given, searched in PATH. Each name becomes a program there that writes its name and
    ''' arguments into the file returned.
    ''' </summary>
    Public Function Apri(ByVal nome As String) As String
        Dim cartella As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable("PATH", cartella & ":" & Environment.GetEnvironmentVariable("PATH"))
        Return Programma(Path.Combine(cartella, nome))
    End Function

    Public Function Programma(ByVal file As String) As String
        Dim aperti As String = file & ".aperto"
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "#!/bin/sh" & vbLf & "echo ""$0 $*"" > """ & aperti & """" & vbLf)
        Process.Start("chmod", "+x """ & file & """").WaitForExit()
        Return aperti
    End Function
End Module
