<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEXIF
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

#Region "  Composants "
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents BtImgPrécédente As System.Windows.Forms.Button
    Friend WithEvents BtImgSuivante As System.Windows.Forms.Button
    Friend WithEvents GBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtLatSec As System.Windows.Forms.TextBox
    Friend WithEvents txtLatMin As System.Windows.Forms.TextBox
    Friend WithEvents cbLatRef As System.Windows.Forms.ComboBox
    Friend WithEvents txtLatDeg As System.Windows.Forms.TextBox
    Friend WithEvents GBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtLonSec As System.Windows.Forms.TextBox
    Friend WithEvents txtLonMin As System.Windows.Forms.TextBox
    Friend WithEvents CbLonRef As System.Windows.Forms.ComboBox
    Friend WithEvents txtLonDeg As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_filepath As System.Windows.Forms.TextBox
    Friend WithEvents mnuFormat As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatD6M0S0 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatD0M4S0 As System.Windows.Forms.MenuItem
    Friend WithEvents Pict As System.Windows.Forms.PictureBox
    Friend WithEvents GBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptionsLectureAuto As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatD4M0S0 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatD0M2S0 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatD0M0S0 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormatAutre As System.Windows.Forms.MenuItem
    Friend WithEvents ckLatitude As System.Windows.Forms.CheckBox
    Friend WithEvents CkLongitude As System.Windows.Forms.CheckBox
    Friend WithEvents CkExifDH As System.Windows.Forms.CheckBox
    Friend WithEvents GBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CkAltitude As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CbALtRef As System.Windows.Forms.ComboBox
    Friend WithEvents txtAltitude As System.Windows.Forms.TextBox
    Friend WithEvents mnuOptionsMaintienAuto As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsExif As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsWinXP As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTagsGps As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPtInterrog As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPtInterrogAide As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPtInterrogApropos As System.Windows.Forms.MenuItem
    Friend WithEvents ListImg As System.Windows.Forms.ListView
    Friend WithEvents bxtTLocMoinsUtC As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CkGpsDH As System.Windows.Forms.CheckBox
    Friend WithEvents GrButtons As System.Windows.Forms.GroupBox
    Friend WithEvents BtBatchWrite As System.Windows.Forms.Button
    Friend WithEvents BtRaz As System.Windows.Forms.Button
    Friend WithEvents BtReadSel As System.Windows.Forms.Button
    Friend WithEvents BtWriteSel As System.Windows.Forms.Button
    Friend WithEvents bxtFormat As System.Windows.Forms.TextBox
    Friend WithEvents CkLoadImg As System.Windows.Forms.CheckBox
    Friend WithEvents bxtMapDatum As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents mnuOptionsTlocMutcAuto As System.Windows.Forms.MenuItem
    Friend WithEvents CkMapDatum As System.Windows.Forms.CheckBox
    Friend WithEvents mnuConv As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvUTM_To_LL As System.Windows.Forms.MenuItem
    Friend WithEvents mnuConvLL_TO_UTM As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSélect As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSélectionnerTout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSélectDésélectTout As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSélectSupprimerTout As System.Windows.Forms.MenuItem
    Friend WithEvents DTExifPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTGpsPicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents mnuFichiers As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFichierOuvrirFicSeul As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFichierOuvrirDossier As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFichierQuitter As System.Windows.Forms.MenuItem
    Friend WithEvents DtExifVide As System.Windows.Forms.TextBox
    Friend WithEvents DtGpsVide As System.Windows.Forms.TextBox
    Friend WithEvents mnuFormatD0M0S2 As System.Windows.Forms.MenuItem
#End Region

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEXIF))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mnuFichiers = New System.Windows.Forms.MenuItem
        Me.mnuFichierOuvrirFicSeul = New System.Windows.Forms.MenuItem
        Me.mnuFichierOuvrirDossier = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuFichierQuitter = New System.Windows.Forms.MenuItem
        Me.mnuSélect = New System.Windows.Forms.MenuItem
        Me.mnuSélectionnerTout = New System.Windows.Forms.MenuItem
        Me.mnuSélectDésélectTout = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.mnuSélectSupprimerTout = New System.Windows.Forms.MenuItem
        Me.mnuFormat = New System.Windows.Forms.MenuItem
        Me.mnuFormatD6M0S0 = New System.Windows.Forms.MenuItem
        Me.mnuFormatD0M4S0 = New System.Windows.Forms.MenuItem
        Me.mnuFormatD0M0S2 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.mnuFormatD4M0S0 = New System.Windows.Forms.MenuItem
        Me.mnuFormatD0M2S0 = New System.Windows.Forms.MenuItem
        Me.mnuFormatD0M0S0 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.mnuFormatAutre = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuOptionsLectureAuto = New System.Windows.Forms.MenuItem
        Me.mnuOptionsMaintienAuto = New System.Windows.Forms.MenuItem
        Me.mnuOptionsTlocMutcAuto = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.mnuTagsExif = New System.Windows.Forms.MenuItem
        Me.mnuTagsWinXP = New System.Windows.Forms.MenuItem
        Me.mnuTagsGps = New System.Windows.Forms.MenuItem
        Me.mnuConv = New System.Windows.Forms.MenuItem
        Me.mnuConvUTM_To_LL = New System.Windows.Forms.MenuItem
        Me.mnuConvLL_TO_UTM = New System.Windows.Forms.MenuItem
        Me.mnuPtInterrog = New System.Windows.Forms.MenuItem
        Me.mnuPtInterrogAide = New System.Windows.Forms.MenuItem
        Me.mnuPtInterrogApropos = New System.Windows.Forms.MenuItem
        Me.BtImgPrécédente = New System.Windows.Forms.Button
        Me.BtImgSuivante = New System.Windows.Forms.Button
        Me.GBox1 = New System.Windows.Forms.GroupBox
        Me.ckLatitude = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtLatSec = New System.Windows.Forms.TextBox
        Me.txtLatMin = New System.Windows.Forms.TextBox
        Me.cbLatRef = New System.Windows.Forms.ComboBox
        Me.txtLatDeg = New System.Windows.Forms.TextBox
        Me.GBox2 = New System.Windows.Forms.GroupBox
        Me.CkLongitude = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.TxtLonSec = New System.Windows.Forms.TextBox
        Me.txtLonMin = New System.Windows.Forms.TextBox
        Me.CbLonRef = New System.Windows.Forms.ComboBox
        Me.txtLonDeg = New System.Windows.Forms.TextBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.txt_filepath = New System.Windows.Forms.TextBox
        Me.Pict = New System.Windows.Forms.PictureBox
        Me.GBox4 = New System.Windows.Forms.GroupBox
        Me.DTExifPicker = New System.Windows.Forms.DateTimePicker
        Me.CkMapDatum = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.bxtMapDatum = New System.Windows.Forms.TextBox
        Me.bxtFormat = New System.Windows.Forms.TextBox
        Me.bxtTLocMoinsUtC = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.CkExifDH = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GBox3 = New System.Windows.Forms.GroupBox
        Me.DTGpsPicker = New System.Windows.Forms.DateTimePicker
        Me.CkGpsDH = New System.Windows.Forms.CheckBox
        Me.CkAltitude = New System.Windows.Forms.CheckBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.CbALtRef = New System.Windows.Forms.ComboBox
        Me.txtAltitude = New System.Windows.Forms.TextBox
        Me.ListImg = New System.Windows.Forms.ListView
        Me.GrButtons = New System.Windows.Forms.GroupBox
        Me.BtBatchWrite = New System.Windows.Forms.Button
        Me.BtRaz = New System.Windows.Forms.Button
        Me.BtReadSel = New System.Windows.Forms.Button
        Me.BtWriteSel = New System.Windows.Forms.Button
        Me.CkLoadImg = New System.Windows.Forms.CheckBox
        Me.DtExifVide = New System.Windows.Forms.TextBox
        Me.DtGpsVide = New System.Windows.Forms.TextBox
        Me.GBox1.SuspendLayout()
        Me.GBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.Pict, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBox4.SuspendLayout()
        Me.GBox3.SuspendLayout()
        Me.GrButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFichiers, Me.mnuSélect, Me.mnuFormat, Me.mnuOptions, Me.MenuItem4, Me.mnuConv, Me.mnuPtInterrog})
        '
        'mnuFichiers
        '
        Me.mnuFichiers.Index = 0
        Me.mnuFichiers.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFichierOuvrirDossier, Me.mnuFichierOuvrirFicSeul, Me.MenuItem5, Me.mnuFichierQuitter})
        Me.mnuFichiers.Text = "  &Fichiers"
        '
        'mnuFichierOuvrirFicSeul
        '
        Me.mnuFichierOuvrirFicSeul.Index = 1
        Me.mnuFichierOuvrirFicSeul.Text = "Ajouter &Fichier"
        '
        'mnuFichierOuvrirDossier
        '
        Me.mnuFichierOuvrirDossier.Index = 0
        Me.mnuFichierOuvrirDossier.Text = "Charger &Dossier"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "-"
        '
        'mnuFichierQuitter
        '
        Me.mnuFichierQuitter.Index = 3
        Me.mnuFichierQuitter.Text = "&Quitter"
        '
        'mnuSélect
        '
        Me.mnuSélect.Index = 1
        Me.mnuSélect.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSélectionnerTout, Me.mnuSélectDésélectTout, Me.MenuItem12, Me.mnuSélectSupprimerTout})
        Me.mnuSélect.Text = "Sélections"
        '
        'mnuSélectionnerTout
        '
        Me.mnuSélectionnerTout.Index = 0
        Me.mnuSélectionnerTout.Text = "Sélectionner Tout"
        '
        'mnuSélectDésélectTout
        '
        Me.mnuSélectDésélectTout.Index = 1
        Me.mnuSélectDésélectTout.Text = "Déselect. tout"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 2
        Me.MenuItem12.Text = "-"
        '
        'mnuSélectSupprimerTout
        '
        Me.mnuSélectSupprimerTout.Index = 3
        Me.mnuSélectSupprimerTout.Text = "Supprimer Tout"
        '
        'mnuFormat
        '
        Me.mnuFormat.Index = 2
        Me.mnuFormat.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFormatD6M0S0, Me.mnuFormatD0M4S0, Me.mnuFormatD0M0S2, Me.MenuItem2, Me.mnuFormatD4M0S0, Me.mnuFormatD0M2S0, Me.mnuFormatD0M0S0, Me.MenuItem3, Me.mnuFormatAutre})
        Me.mnuFormat.Text = "For&mat"
        '
        'mnuFormatD6M0S0
        '
        Me.mnuFormatD6M0S0.Index = 0
        Me.mnuFormatD6M0S0.Text = "&Deg,dddddd"
        '
        'mnuFormatD0M4S0
        '
        Me.mnuFormatD0M4S0.Index = 1
        Me.mnuFormatD0M4S0.Text = "Deg - &Min,dddd"
        '
        'mnuFormatD0M0S2
        '
        Me.mnuFormatD0M0S2.Index = 2
        Me.mnuFormatD0M0S2.Text = "Deg - Min - &Sec,dd"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 3
        Me.MenuItem2.Text = "-"
        '
        'mnuFormatD4M0S0
        '
        Me.mnuFormatD4M0S0.Index = 4
        Me.mnuFormatD4M0S0.Text = "Deg,dddd"
        '
        'mnuFormatD0M2S0
        '
        Me.mnuFormatD0M2S0.Index = 5
        Me.mnuFormatD0M2S0.Text = "Deg - Min,dd"
        '
        'mnuFormatD0M0S0
        '
        Me.mnuFormatD0M0S0.Index = 6
        Me.mnuFormatD0M0S0.Text = "Deg - Min - Sec"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 7
        Me.MenuItem3.Text = "-"
        '
        'mnuFormatAutre
        '
        Me.mnuFormatAutre.Index = 8
        Me.mnuFormatAutre.Text = "Autre Format"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 3
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptionsLectureAuto, Me.mnuOptionsMaintienAuto, Me.mnuOptionsTlocMutcAuto, Me.MenuItem8, Me.MenuItem6, Me.MenuItem7})
        Me.mnuOptions.Text = "&Options"
        '
        'mnuOptionsLectureAuto
        '
        Me.mnuOptionsLectureAuto.Index = 0
        Me.mnuOptionsLectureAuto.Text = "&Lecture Auto."
        '
        'mnuOptionsMaintienAuto
        '
        Me.mnuOptionsMaintienAuto.Index = 1
        Me.mnuOptionsMaintienAuto.Tag = ""
        Me.mnuOptionsMaintienAuto.Text = "Maintien &Aff."
        '
        'mnuOptionsTlocMutcAuto
        '
        Me.mnuOptionsTlocMutcAuto.Index = 2
        Me.mnuOptionsTlocMutcAuto.Text = "Tloc-Utc Auto"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 3
        Me.MenuItem8.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Checked = True
        Me.MenuItem6.Index = 4
        Me.MenuItem6.Text = "Ecrire &UTM"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 5
        Me.MenuItem7.Text = "&Marge UTM"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 4
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuTagsExif, Me.mnuTagsWinXP, Me.mnuTagsGps})
        Me.MenuItem4.Text = "VoirTags"
        '
        'mnuTagsExif
        '
        Me.mnuTagsExif.Index = 0
        Me.mnuTagsExif.Text = "Exif"
        '
        'mnuTagsWinXP
        '
        Me.mnuTagsWinXP.Index = 1
        Me.mnuTagsWinXP.Text = "WinXP"
        '
        'mnuTagsGps
        '
        Me.mnuTagsGps.Index = 2
        Me.mnuTagsGps.Text = "Gps"
        '
        'mnuConv
        '
        Me.mnuConv.Index = 5
        Me.mnuConv.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuConvUTM_To_LL, Me.mnuConvLL_TO_UTM})
        Me.mnuConv.Text = "Conversions"
        '
        'mnuConvUTM_To_LL
        '
        Me.mnuConvUTM_To_LL.Index = 0
        Me.mnuConvUTM_To_LL.Text = "UTM to LL"
        '
        'mnuConvLL_TO_UTM
        '
        Me.mnuConvLL_TO_UTM.Index = 1
        Me.mnuConvLL_TO_UTM.Text = "LL to UTM"
        '
        'mnuPtInterrog
        '
        Me.mnuPtInterrog.Index = 6
        Me.mnuPtInterrog.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuPtInterrogAide, Me.mnuPtInterrogApropos})
        Me.mnuPtInterrog.Text = "  ?"
        '
        'mnuPtInterrogAide
        '
        Me.mnuPtInterrogAide.Index = 0
        Me.mnuPtInterrogAide.Text = "Aide"
        '
        'mnuPtInterrogApropos
        '
        Me.mnuPtInterrogApropos.Index = 1
        Me.mnuPtInterrogApropos.Text = "A propos ..."
        '
        'BtImgPrécédente
        '
        Me.BtImgPrécédente.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtImgPrécédente.Image = CType(resources.GetObject("BtImgPrécédente.Image"), System.Drawing.Image)
        Me.BtImgPrécédente.Location = New System.Drawing.Point(2, 5)
        Me.BtImgPrécédente.Name = "BtImgPrécédente"
        Me.BtImgPrécédente.Size = New System.Drawing.Size(18, 195)
        Me.BtImgPrécédente.TabIndex = 28
        Me.BtImgPrécédente.UseVisualStyleBackColor = False
        '
        'BtImgSuivante
        '
        Me.BtImgSuivante.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtImgSuivante.Image = CType(resources.GetObject("BtImgSuivante.Image"), System.Drawing.Image)
        Me.BtImgSuivante.Location = New System.Drawing.Point(2, 205)
        Me.BtImgSuivante.Name = "BtImgSuivante"
        Me.BtImgSuivante.Size = New System.Drawing.Size(18, 195)
        Me.BtImgSuivante.TabIndex = 29
        Me.BtImgSuivante.UseVisualStyleBackColor = False
        '
        'GBox1
        '
        Me.GBox1.Controls.Add(Me.ckLatitude)
        Me.GBox1.Controls.Add(Me.Label4)
        Me.GBox1.Controls.Add(Me.Label6)
        Me.GBox1.Controls.Add(Me.Label5)
        Me.GBox1.Controls.Add(Me.txtLatSec)
        Me.GBox1.Controls.Add(Me.txtLatMin)
        Me.GBox1.Controls.Add(Me.cbLatRef)
        Me.GBox1.Controls.Add(Me.txtLatDeg)
        Me.GBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GBox1.Location = New System.Drawing.Point(323, 87)
        Me.GBox1.Name = "GBox1"
        Me.GBox1.Size = New System.Drawing.Size(268, 42)
        Me.GBox1.TabIndex = 44
        Me.GBox1.TabStop = False
        '
        'ckLatitude
        '
        Me.ckLatitude.AutoSize = True
        Me.ckLatitude.Location = New System.Drawing.Point(6, -1)
        Me.ckLatitude.Name = "ckLatitude"
        Me.ckLatitude.Size = New System.Drawing.Size(64, 17)
        Me.ckLatitude.TabIndex = 55
        Me.ckLatitude.Text = "Latitude"
        Me.ckLatitude.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(85, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(30, 13)
        Me.Label4.TabIndex = 51
        Me.Label4.Text = "Deg."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(215, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 53
        Me.Label6.Text = "Sec."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(154, -1)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "Min."
        '
        'txtLatSec
        '
        Me.txtLatSec.Location = New System.Drawing.Point(201, 17)
        Me.txtLatSec.Name = "txtLatSec"
        Me.txtLatSec.Size = New System.Drawing.Size(62, 20)
        Me.txtLatSec.TabIndex = 49
        Me.txtLatSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLatMin
        '
        Me.txtLatMin.Location = New System.Drawing.Point(135, 17)
        Me.txtLatMin.Name = "txtLatMin"
        Me.txtLatMin.Size = New System.Drawing.Size(67, 20)
        Me.txtLatMin.TabIndex = 48
        Me.txtLatMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cbLatRef
        '
        Me.cbLatRef.FormattingEnabled = True
        Me.cbLatRef.Location = New System.Drawing.Point(6, 17)
        Me.cbLatRef.Name = "cbLatRef"
        Me.cbLatRef.Size = New System.Drawing.Size(54, 21)
        Me.cbLatRef.TabIndex = 47
        '
        'txtLatDeg
        '
        Me.txtLatDeg.Location = New System.Drawing.Point(60, 17)
        Me.txtLatDeg.Name = "txtLatDeg"
        Me.txtLatDeg.Size = New System.Drawing.Size(76, 20)
        Me.txtLatDeg.TabIndex = 46
        Me.txtLatDeg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GBox2
        '
        Me.GBox2.Controls.Add(Me.CkLongitude)
        Me.GBox2.Controls.Add(Me.Label8)
        Me.GBox2.Controls.Add(Me.Label9)
        Me.GBox2.Controls.Add(Me.Label10)
        Me.GBox2.Controls.Add(Me.TxtLonSec)
        Me.GBox2.Controls.Add(Me.txtLonMin)
        Me.GBox2.Controls.Add(Me.CbLonRef)
        Me.GBox2.Controls.Add(Me.txtLonDeg)
        Me.GBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GBox2.Location = New System.Drawing.Point(323, 42)
        Me.GBox2.Name = "GBox2"
        Me.GBox2.Size = New System.Drawing.Size(268, 42)
        Me.GBox2.TabIndex = 45
        Me.GBox2.TabStop = False
        '
        'CkLongitude
        '
        Me.CkLongitude.AutoSize = True
        Me.CkLongitude.Location = New System.Drawing.Point(6, -1)
        Me.CkLongitude.Name = "CkLongitude"
        Me.CkLongitude.Size = New System.Drawing.Size(73, 17)
        Me.CkLongitude.TabIndex = 57
        Me.CkLongitude.Text = "Longitude"
        Me.CkLongitude.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(85, 1)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(30, 13)
        Me.Label8.TabIndex = 53
        Me.Label8.Text = "Deg."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(215, -1)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(29, 13)
        Me.Label9.TabIndex = 55
        Me.Label9.Text = "Sec."
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(154, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(27, 13)
        Me.Label10.TabIndex = 54
        Me.Label10.Text = "Min."
        '
        'TxtLonSec
        '
        Me.TxtLonSec.Location = New System.Drawing.Point(201, 17)
        Me.TxtLonSec.Name = "TxtLonSec"
        Me.TxtLonSec.Size = New System.Drawing.Size(62, 20)
        Me.TxtLonSec.TabIndex = 52
        Me.TxtLonSec.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtLonMin
        '
        Me.txtLonMin.Location = New System.Drawing.Point(135, 17)
        Me.txtLonMin.Name = "txtLonMin"
        Me.txtLonMin.Size = New System.Drawing.Size(67, 20)
        Me.txtLonMin.TabIndex = 51
        Me.txtLonMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'CbLonRef
        '
        Me.CbLonRef.FormattingEnabled = True
        Me.CbLonRef.Location = New System.Drawing.Point(6, 17)
        Me.CbLonRef.Name = "CbLonRef"
        Me.CbLonRef.Size = New System.Drawing.Size(54, 21)
        Me.CbLonRef.TabIndex = 50
        '
        'txtLonDeg
        '
        Me.txtLonDeg.Location = New System.Drawing.Point(60, 17)
        Me.txtLonDeg.Name = "txtLonDeg"
        Me.txtLonDeg.Size = New System.Drawing.Size(76, 20)
        Me.txtLonDeg.TabIndex = 49
        Me.txtLonDeg.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.BtImgPrécédente)
        Me.GroupBox4.Controls.Add(Me.BtImgSuivante)
        Me.GroupBox4.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(23, 400)
        Me.GroupBox4.TabIndex = 47
        Me.GroupBox4.TabStop = False
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txt_filepath)
        Me.GroupBox5.Location = New System.Drawing.Point(30, -5)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(561, 38)
        Me.GroupBox5.TabIndex = 48
        Me.GroupBox5.TabStop = False
        '
        'txt_filepath
        '
        Me.txt_filepath.Location = New System.Drawing.Point(3, 12)
        Me.txt_filepath.Name = "txt_filepath"
        Me.txt_filepath.Size = New System.Drawing.Size(554, 20)
        Me.txt_filepath.TabIndex = 2
        '
        'Pict
        '
        Me.Pict.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Pict.Location = New System.Drawing.Point(33, 42)
        Me.Pict.Name = "Pict"
        Me.Pict.Size = New System.Drawing.Size(284, 213)
        Me.Pict.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pict.TabIndex = 51
        Me.Pict.TabStop = False
        '
        'GBox4
        '
        Me.GBox4.Controls.Add(Me.DtExifVide)
        Me.GBox4.Controls.Add(Me.DTExifPicker)
        Me.GBox4.Controls.Add(Me.CkMapDatum)
        Me.GBox4.Controls.Add(Me.Label3)
        Me.GBox4.Controls.Add(Me.bxtMapDatum)
        Me.GBox4.Controls.Add(Me.bxtFormat)
        Me.GBox4.Controls.Add(Me.bxtTLocMoinsUtC)
        Me.GBox4.Controls.Add(Me.Label1)
        Me.GBox4.Controls.Add(Me.CkExifDH)
        Me.GBox4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GBox4.Location = New System.Drawing.Point(323, 177)
        Me.GBox4.Name = "GBox4"
        Me.GBox4.Size = New System.Drawing.Size(268, 42)
        Me.GBox4.TabIndex = 46
        Me.GBox4.TabStop = False
        '
        'DTExifPicker
        '
        Me.DTExifPicker.CustomFormat = "yyyy:MM:dd HH:mm:ss"
        Me.DTExifPicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTExifPicker.Location = New System.Drawing.Point(6, 19)
        Me.DTExifPicker.Name = "DTExifPicker"
        Me.DTExifPicker.Size = New System.Drawing.Size(130, 20)
        Me.DTExifPicker.TabIndex = 72
        '
        'CkMapDatum
        '
        Me.CkMapDatum.AutoSize = True
        Me.CkMapDatum.Location = New System.Drawing.Point(130, 0)
        Me.CkMapDatum.Name = "CkMapDatum"
        Me.CkMapDatum.Size = New System.Drawing.Size(63, 17)
        Me.CkMapDatum.TabIndex = 71
        Me.CkMapDatum.Text = "SysGéo"
        Me.ToolTip1.SetToolTip(Me.CkMapDatum, "Système Géodésique de référence (MapDatum).")
        Me.CkMapDatum.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(192, 1)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 70
        Me.Label3.Text = "Format"
        '
        'bxtMapDatum
        '
        Me.bxtMapDatum.Location = New System.Drawing.Point(135, 19)
        Me.bxtMapDatum.Name = "bxtMapDatum"
        Me.bxtMapDatum.Size = New System.Drawing.Size(52, 20)
        Me.bxtMapDatum.TabIndex = 69
        Me.bxtMapDatum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.bxtMapDatum, "Système Géodésique de référence (MapDatum).")
        '
        'bxtFormat
        '
        Me.bxtFormat.Location = New System.Drawing.Point(186, 19)
        Me.bxtFormat.Name = "bxtFormat"
        Me.bxtFormat.Size = New System.Drawing.Size(52, 20)
        Me.bxtFormat.TabIndex = 67
        Me.bxtFormat.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.bxtFormat, "Format Interne des coordonnées (Rational Exif).")
        '
        'bxtTLocMoinsUtC
        '
        Me.bxtTLocMoinsUtC.Location = New System.Drawing.Point(234, 19)
        Me.bxtTLocMoinsUtC.Name = "bxtTLocMoinsUtC"
        Me.bxtTLocMoinsUtC.Size = New System.Drawing.Size(29, 20)
        Me.bxtTLocMoinsUtC.TabIndex = 66
        Me.bxtTLocMoinsUtC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.bxtTLocMoinsUtC, "Ecart HLoc-UTC (+1 heure en hiver, +2 en été).")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(237, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 13)
        Me.Label1.TabIndex = 65
        Me.Label1.Text = "L-U"
        Me.ToolTip1.SetToolTip(Me.Label1, "Décalage HLocale-UTC (+1 heure en hiver, +2 en été).")
        '
        'CkExifDH
        '
        Me.CkExifDH.AutoSize = True
        Me.CkExifDH.Location = New System.Drawing.Point(6, 0)
        Me.CkExifDH.Name = "CkExifDH"
        Me.CkExifDH.Size = New System.Drawing.Size(94, 17)
        Me.CkExifDH.TabIndex = 61
        Me.CkExifDH.Text = "Exif Dt-Hr (loc)"
        Me.CkExifDH.UseVisualStyleBackColor = True
        '
        'GBox3
        '
        Me.GBox3.Controls.Add(Me.DtGpsVide)
        Me.GBox3.Controls.Add(Me.DTGpsPicker)
        Me.GBox3.Controls.Add(Me.CkGpsDH)
        Me.GBox3.Controls.Add(Me.CkAltitude)
        Me.GBox3.Controls.Add(Me.Label7)
        Me.GBox3.Controls.Add(Me.CbALtRef)
        Me.GBox3.Controls.Add(Me.txtAltitude)
        Me.GBox3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GBox3.Location = New System.Drawing.Point(323, 132)
        Me.GBox3.Name = "GBox3"
        Me.GBox3.Size = New System.Drawing.Size(268, 42)
        Me.GBox3.TabIndex = 53
        Me.GBox3.TabStop = False
        '
        'DTGpsPicker
        '
        Me.DTGpsPicker.CustomFormat = "yyyy:MM:dd HH:mm:ss"
        Me.DTGpsPicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTGpsPicker.Location = New System.Drawing.Point(135, 17)
        Me.DTGpsPicker.Name = "DTGpsPicker"
        Me.DTGpsPicker.Size = New System.Drawing.Size(128, 20)
        Me.DTGpsPicker.TabIndex = 73
        Me.DTGpsPicker.Value = New Date(2006, 12, 20, 0, 0, 0, 0)
        '
        'CkGpsDH
        '
        Me.CkGpsDH.AutoSize = True
        Me.CkGpsDH.Location = New System.Drawing.Point(130, 0)
        Me.CkGpsDH.Name = "CkGpsDH"
        Me.CkGpsDH.Size = New System.Drawing.Size(97, 17)
        Me.CkGpsDH.TabIndex = 64
        Me.CkGpsDH.Text = "Gps Ht-Hr (utc)"
        Me.CkGpsDH.UseVisualStyleBackColor = True
        '
        'CkAltitude
        '
        Me.CkAltitude.AutoSize = True
        Me.CkAltitude.Location = New System.Drawing.Point(6, 0)
        Me.CkAltitude.Name = "CkAltitude"
        Me.CkAltitude.Size = New System.Drawing.Size(61, 17)
        Me.CkAltitude.TabIndex = 62
        Me.CkAltitude.Text = "Altitude"
        Me.CkAltitude.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(78, 1)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "Mètres"
        '
        'CbALtRef
        '
        Me.CbALtRef.FormattingEnabled = True
        Me.CbALtRef.Location = New System.Drawing.Point(6, 17)
        Me.CbALtRef.Name = "CbALtRef"
        Me.CbALtRef.Size = New System.Drawing.Size(54, 21)
        Me.CbALtRef.TabIndex = 60
        '
        'txtAltitude
        '
        Me.txtAltitude.Location = New System.Drawing.Point(60, 17)
        Me.txtAltitude.Name = "txtAltitude"
        Me.txtAltitude.Size = New System.Drawing.Size(76, 20)
        Me.txtAltitude.TabIndex = 59
        Me.txtAltitude.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ListImg
        '
        Me.ListImg.AllowColumnReorder = True
        Me.ListImg.FullRowSelect = True
        Me.ListImg.GridLines = True
        Me.ListImg.Location = New System.Drawing.Point(33, 260)
        Me.ListImg.Name = "ListImg"
        Me.ListImg.Size = New System.Drawing.Size(556, 139)
        Me.ListImg.TabIndex = 63
        Me.ListImg.UseCompatibleStateImageBehavior = False
        Me.ListImg.View = System.Windows.Forms.View.Details
        '
        'GrButtons
        '
        Me.GrButtons.Controls.Add(Me.BtBatchWrite)
        Me.GrButtons.Controls.Add(Me.BtRaz)
        Me.GrButtons.Controls.Add(Me.BtReadSel)
        Me.GrButtons.Controls.Add(Me.BtWriteSel)
        Me.GrButtons.Location = New System.Drawing.Point(323, 219)
        Me.GrButtons.Name = "GrButtons"
        Me.GrButtons.Size = New System.Drawing.Size(268, 33)
        Me.GrButtons.TabIndex = 69
        Me.GrButtons.TabStop = False
        '
        'BtBatchWrite
        '
        Me.BtBatchWrite.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtBatchWrite.Location = New System.Drawing.Point(138, 9)
        Me.BtBatchWrite.Name = "BtBatchWrite"
        Me.BtBatchWrite.Size = New System.Drawing.Size(60, 24)
        Me.BtBatchWrite.TabIndex = 66
        Me.BtBatchWrite.Text = "Batch"
        Me.BtBatchWrite.UseVisualStyleBackColor = False
        '
        'BtRaz
        '
        Me.BtRaz.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtRaz.Location = New System.Drawing.Point(204, 9)
        Me.BtRaz.Name = "BtRaz"
        Me.BtRaz.Size = New System.Drawing.Size(60, 24)
        Me.BtRaz.TabIndex = 65
        Me.BtRaz.Text = "Raz"
        Me.BtRaz.UseVisualStyleBackColor = False
        '
        'BtReadSel
        '
        Me.BtReadSel.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtReadSel.Location = New System.Drawing.Point(6, 9)
        Me.BtReadSel.Name = "BtReadSel"
        Me.BtReadSel.Size = New System.Drawing.Size(60, 24)
        Me.BtReadSel.TabIndex = 63
        Me.BtReadSel.Text = "Lire Sel."
        Me.BtReadSel.UseVisualStyleBackColor = False
        '
        'BtWriteSel
        '
        Me.BtWriteSel.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.BtWriteSel.Location = New System.Drawing.Point(72, 9)
        Me.BtWriteSel.Name = "BtWriteSel"
        Me.BtWriteSel.Size = New System.Drawing.Size(60, 24)
        Me.BtWriteSel.TabIndex = 64
        Me.BtWriteSel.Text = "Ecr. Sel."
        Me.BtWriteSel.UseVisualStyleBackColor = False
        '
        'CkLoadImg
        '
        Me.CkLoadImg.AutoSize = True
        Me.CkLoadImg.Location = New System.Drawing.Point(33, 29)
        Me.CkLoadImg.Name = "CkLoadImg"
        Me.CkLoadImg.Size = New System.Drawing.Size(15, 14)
        Me.CkLoadImg.TabIndex = 70
        Me.CkLoadImg.UseVisualStyleBackColor = True
        '
        'DtExifVide
        '
        Me.DtExifVide.Location = New System.Drawing.Point(317, 16)
        Me.DtExifVide.Name = "DtExifVide"
        Me.DtExifVide.Size = New System.Drawing.Size(76, 20)
        Me.DtExifVide.TabIndex = 73
        Me.DtExifVide.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'DtGpsVide
        '
        Me.DtGpsVide.Location = New System.Drawing.Point(317, 16)
        Me.DtGpsVide.Name = "DtGpsVide"
        Me.DtGpsVide.Size = New System.Drawing.Size(76, 20)
        Me.DtGpsVide.TabIndex = 75
        Me.DtGpsVide.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'frmEXIF
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(599, 413)
        Me.Controls.Add(Me.CkLoadImg)
        Me.Controls.Add(Me.GrButtons)
        Me.Controls.Add(Me.ListImg)
        Me.Controls.Add(Me.GBox3)
        Me.Controls.Add(Me.Pict)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GBox4)
        Me.Controls.Add(Me.GBox2)
        Me.Controls.Add(Me.GBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimizeBox = False
        Me.Name = "frmEXIF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "RwGpsExif - Lit/Ecrit Coord. Exif -- Paul Martin - htpp://geotag.example " & _
            "- 1/2007"
        Me.GBox1.ResumeLayout(False)
        Me.GBox1.PerformLayout()
        Me.GBox2.ResumeLayout(False)
        Me.GBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.Pict, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBox4.ResumeLayout(False)
        Me.GBox4.PerformLayout()
        Me.GBox3.ResumeLayout(False)
        Me.GBox3.PerformLayout()
        Me.GrButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
