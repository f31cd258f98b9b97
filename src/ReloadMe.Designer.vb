<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReloadMe
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReloadMe))
        Me.puntate = New System.Windows.Forms.ListBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.stato = New System.Windows.Forms.Label
        Me.velocita = New System.Windows.Forms.Label
        Me.codalabel = New System.Windows.Forms.Label
        Me.scaricacoda = New System.Windows.Forms.Button
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.svuota = New System.Windows.Forms.Button
        Me.status = New System.Windows.Forms.Label
        Me.immagine = New System.Windows.Forms.PictureBox
        Me.annulla = New System.Windows.Forms.Button
        Me.corrente = New System.Windows.Forms.Label
        Me.info = New System.Windows.Forms.LinkLabel
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.cartelle = New System.Windows.Forms.CheckBox
        Me.scegli = New System.Windows.Forms.FolderBrowserDialog
        Me.pathchoose = New System.Windows.Forms.Button
        Me.perc = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.salva = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.memorizza = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Annullatutto = New System.Windows.Forms.Button
        Me.saveonexit = New System.Windows.Forms.CheckBox
        Me.carica = New System.Windows.Forms.Button
        Me.scaricasubito = New System.Windows.Forms.CheckBox
        Me.controllaagg = New System.Windows.Forms.CheckBox
        Me.iconabarra = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EsciToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cerca = New System.Windows.Forms.TextBox
        Me.coda = New System.Windows.Forms.ListView
        Me.puntat = New System.Windows.Forms.ColumnHeader
        Me.stat = New System.Windows.Forms.ColumnHeader
        Me.Label2 = New System.Windows.Forms.Label
        Me.datapal = New System.Windows.Forms.TextBox
        Me.programmi = New System.Windows.Forms.ListBox
        CType(Me.immagine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'puntate
        '
        resources.ApplyResources(Me.puntate, "puntate")
        Me.puntate.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.puntate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.puntate.FormattingEnabled = True
        Me.puntate.Name = "puntate"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'stato
        '
        resources.ApplyResources(Me.stato, "stato")
        Me.stato.Name = "stato"
        '
        'velocita
        '
        resources.ApplyResources(Me.velocita, "velocita")
        Me.velocita.Name = "velocita"
        '
        'codalabel
        '
        resources.ApplyResources(Me.codalabel, "codalabel")
        Me.codalabel.Name = "codalabel"
        '
        'scaricacoda
        '
        resources.ApplyResources(Me.scaricacoda, "scaricacoda")
        Me.scaricacoda.ImageList = Me.ImageList1
        Me.scaricacoda.Name = "scaricacoda"
        Me.scaricacoda.UseVisualStyleBackColor = True
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.White
        Me.ImageList1.Images.SetKeyName(0, "Play gray.png")
        Me.ImageList1.Images.SetKeyName(1, "Play Green1616.png")
        Me.ImageList1.Images.SetKeyName(2, "Stop Red1616.png")
        Me.ImageList1.Images.SetKeyName(3, "Folder Yellow Arrow Down1616.png")
        Me.ImageList1.Images.SetKeyName(4, "Delete - Cancel 1616.png")
        Me.ImageList1.Images.SetKeyName(5, "freccia giu 1616.ico")
        '
        'svuota
        '
        resources.ApplyResources(Me.svuota, "svuota")
        Me.svuota.Name = "svuota"
        Me.svuota.UseVisualStyleBackColor = True
        '
        'status
        '
        resources.ApplyResources(Me.status, "status")
        Me.status.Name = "status"
        '
        'immagine
        '
        resources.ApplyResources(Me.immagine, "immagine")
        Me.immagine.BackColor = System.Drawing.SystemColors.Control
        Me.immagine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.immagine.ErrorImage = Nothing
        Me.immagine.InitialImage = Nothing
        Me.immagine.Name = "immagine"
        Me.immagine.TabStop = False
        '
        'annulla
        '
        resources.ApplyResources(Me.annulla, "annulla")
        Me.annulla.ImageList = Me.ImageList1
        Me.annulla.Name = "annulla"
        Me.annulla.UseVisualStyleBackColor = True
        '
        'corrente
        '
        resources.ApplyResources(Me.corrente, "corrente")
        Me.corrente.Name = "corrente"
        '
        'info
        '
        resources.ApplyResources(Me.info, "info")
        Me.info.LinkColor = System.Drawing.Color.Blue
        Me.info.Name = "info"
        Me.info.TabStop = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'cartelle
        '
        resources.ApplyResources(Me.cartelle, "cartelle")
        Me.cartelle.BackColor = System.Drawing.SystemColors.Control
        Me.cartelle.Name = "cartelle"
        Me.cartelle.UseVisualStyleBackColor = False
        '
        'pathchoose
        '
        resources.ApplyResources(Me.pathchoose, "pathchoose")
        Me.pathchoose.ImageList = Me.ImageList1
        Me.pathchoose.Name = "pathchoose"
        Me.pathchoose.UseVisualStyleBackColor = True
        '
        'perc
        '
        Me.perc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.perc, "perc")
        Me.perc.Name = "perc"
        Me.perc.ReadOnly = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'salva
        '
        resources.ApplyResources(Me.salva, "salva")
        Me.salva.Name = "salva"
        Me.salva.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.Controls.Add(Me.memorizza)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cartelle)
        Me.GroupBox1.Controls.Add(Me.pathchoose)
        Me.GroupBox1.Controls.Add(Me.perc)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'memorizza
        '
        resources.ApplyResources(Me.memorizza, "memorizza")
        Me.memorizza.Name = "memorizza"
        Me.memorizza.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.Controls.Add(Me.Annullatutto)
        Me.GroupBox2.Controls.Add(Me.saveonexit)
        Me.GroupBox2.Controls.Add(Me.carica)
        Me.GroupBox2.Controls.Add(Me.scaricasubito)
        Me.GroupBox2.Controls.Add(Me.svuota)
        Me.GroupBox2.Controls.Add(Me.salva)
        Me.GroupBox2.Controls.Add(Me.scaricacoda)
        Me.GroupBox2.Controls.Add(Me.annulla)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Annullatutto
        '
        resources.ApplyResources(Me.Annullatutto, "Annullatutto")
        Me.Annullatutto.ImageList = Me.ImageList1
        Me.Annullatutto.Name = "Annullatutto"
        Me.Annullatutto.UseVisualStyleBackColor = True
        '
        'saveonexit
        '
        resources.ApplyResources(Me.saveonexit, "saveonexit")
        Me.saveonexit.Name = "saveonexit"
        Me.saveonexit.UseVisualStyleBackColor = True
        '
        'carica
        '
        resources.ApplyResources(Me.carica, "carica")
        Me.carica.Name = "carica"
        Me.carica.UseVisualStyleBackColor = True
        '
        'scaricasubito
        '
        resources.ApplyResources(Me.scaricasubito, "scaricasubito")
        Me.scaricasubito.Name = "scaricasubito"
        Me.scaricasubito.UseVisualStyleBackColor = True
        '
        'controllaagg
        '
        resources.ApplyResources(Me.controllaagg, "controllaagg")
        Me.controllaagg.Name = "controllaagg"
        Me.controllaagg.UseVisualStyleBackColor = True
        '
        'iconabarra
        '
        Me.iconabarra.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.iconabarra, "iconabarra")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EsciToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ContextMenuStrip1.ShowImageMargin = False
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'EsciToolStripMenuItem
        '
        Me.EsciToolStripMenuItem.Name = "EsciToolStripMenuItem"
        resources.ApplyResources(Me.EsciToolStripMenuItem, "EsciToolStripMenuItem")
        '
        'cerca
        '
        resources.ApplyResources(Me.cerca, "cerca")
        Me.cerca.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.cerca.Name = "cerca"
        '
        'coda
        '
        resources.ApplyResources(Me.coda, "coda")
        Me.coda.AutoArrange = False
        Me.coda.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.puntat, Me.stat})
        Me.coda.FullRowSelect = True
        Me.coda.GridLines = True
        Me.coda.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.coda.MultiSelect = False
        Me.coda.Name = "coda"
        Me.coda.SmallImageList = Me.ImageList1
        Me.coda.UseCompatibleStateImageBehavior = False
        Me.coda.View = System.Windows.Forms.View.Details
        '
        'puntat
        '
        resources.ApplyResources(Me.puntat, "puntat")
        '
        'stat
        '
        resources.ApplyResources(Me.stat, "stat")
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'datapal
        '
        resources.ApplyResources(Me.datapal, "datapal")
        Me.datapal.Name = "datapal"
        Me.datapal.ReadOnly = True
        '
        'programmi
        '
        resources.ApplyResources(Me.programmi, "programmi")
        Me.programmi.FormattingEnabled = True
        Me.programmi.Name = "programmi"
        '
        'ReloadMe
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.programmi)
        Me.Controls.Add(Me.corrente)
        Me.Controls.Add(Me.datapal)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cerca)
        Me.Controls.Add(Me.coda)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.controllaagg)
        Me.Controls.Add(Me.status)
        Me.Controls.Add(Me.immagine)
        Me.Controls.Add(Me.codalabel)
        Me.Controls.Add(Me.info)
        Me.Controls.Add(Me.puntate)
        Me.Controls.Add(Me.stato)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.velocita)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Name = "ReloadMe"
        CType(Me.immagine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents puntate As System.Windows.Forms.ListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents stato As System.Windows.Forms.Label
    Friend WithEvents velocita As System.Windows.Forms.Label
    Friend WithEvents codalabel As System.Windows.Forms.Label
    Friend WithEvents scaricacoda As System.Windows.Forms.Button
    Friend WithEvents svuota As System.Windows.Forms.Button
    Friend WithEvents status As System.Windows.Forms.Label
    Friend WithEvents immagine As System.Windows.Forms.PictureBox
    Friend WithEvents annulla As System.Windows.Forms.Button
    Friend WithEvents info As System.Windows.Forms.LinkLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cartelle As System.Windows.Forms.CheckBox
    Friend WithEvents scegli As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents pathchoose As System.Windows.Forms.Button
    Friend WithEvents perc As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents salva As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents carica As System.Windows.Forms.Button
    Friend WithEvents memorizza As System.Windows.Forms.CheckBox
    Friend WithEvents saveonexit As System.Windows.Forms.CheckBox
    Friend WithEvents controllaagg As System.Windows.Forms.CheckBox
    Friend WithEvents iconabarra As System.Windows.Forms.NotifyIcon
    Friend WithEvents cerca As System.Windows.Forms.TextBox
    Friend WithEvents coda As System.Windows.Forms.ListView
    Friend WithEvents puntat As System.Windows.Forms.ColumnHeader
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents stat As System.Windows.Forms.ColumnHeader
    Friend WithEvents scaricasubito As System.Windows.Forms.CheckBox
    Public WithEvents corrente As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents datapal As System.Windows.Forms.TextBox
    Friend WithEvents programmi As System.Windows.Forms.ListBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EsciToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Annullatutto As System.Windows.Forms.Button

End Class
