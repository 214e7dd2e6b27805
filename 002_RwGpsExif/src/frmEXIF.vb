' Manages a photo list for viewing and editing GPS tags in JPEG files: a folder or single files
' fill ListImg, the chosen row gets a scaled preview, and its longitude, latitude, altitude and
' GPS/Exif date-times are shown in boxes that the user can edit and write back to every selected
' photo, or write in batch from a list file through the GpsExif objects. Each row keeps the file
' name in column 0 and the folder in column 6, and GetLwFilePath rebuilds every read or write path
' from them. _PtSel is the displayed row shared by navigation, loading and writing, with -1 for
' none. Coordinates move between ReadCoordFromBoxes and the Write...InBoxes routines as signed
' decimal degrees, and _fmtAffRw picks how the boxes split them. Option Compare Text makes every
' string = and Select Case in the class case-insensitive, so "lecAuto" equals "LecAuto" and "Cb"
' matches "cb".
Option Compare Text
Imports System.Math

Public Class frmEXIF

    ' Chemins pour les répertoires : Oui Avec contre-slash
    ' Chemins pour les fichiers : Non, sans contre-slash.
    ' Donc : si dirPath, alors Dirpath & "\" & NomFichier

    Private _DateNull As String = "0000:01:01"
    Private _TimeNull As String = "00:00:00"
    Private _DateTimeNull As String = _DateNull & " " & _TimeNull

    ''' <summary>
    ''' Characters 2, 4 and 6 are the decimal counts for degrees, minutes and seconds, read with Mid
    ''' by WriteLatitudeInBoxes and WriteLongitudeInBoxes; "D0M0S2" shows whole degrees and minutes
    ''' with seconds to two decimals. Load replaces this initial value with the saved setting.
    ''' </summary>
    Private _fmtAffRw As String = "D0M0S0"  'format d'affichage des coordonnées dans RwGpsExif

    ''' <summary>
    ''' The offset may be fractional. Load fills it either from claTimeZone divided by 3600 or from
    ''' the saved setting, and BtBatchWrite_Click hands the box value to _Gx before batch writing.
    ''' </summary>
    Private _TlocMoinsUtc As Double = 1 ' écart HL - Utc en nombre entiers d'heures

    Private _MapDatum As String = "WGS84"

    ''' <summary>
    ''' When True, Load computes the offset instead of reading the setting, and bxtLocUtC_Click only
    ''' displays it; mnuOptionsTlocMutcAuto_Click toggles it.
    ''' </summary>
    Private _LmUAuto As Boolean = True  'Calcul automatique de TlocMoinsUtc

    Private _gpsVersionId As String = "2200"
    Private _exifVersionId As String = "0220"

    ''' <summary>
    ''' Decides what LoadCoord does on each display: "LecAuto" reads the photo tags into the boxes
    ''' and the list, "Maintien" keeps the box contents, "BlankAuto" clears them. CocheMnuOptions
    ''' stores anything other than "LecAuto" as "Maintien".
    ''' </summary>
    Private _options As String = "Maintien" ' "lecAuto"

    Private _filepath As String = ""
    Private _dirPath As String = ""

    ''' <summary>
    ''' Index of the displayed ListImg row; it is -1 after the list is emptied, and navigation and
    ''' WriteCoordInBoxes test it before indexing the list.
    ''' </summary>
    Private _PtSel As Integer
    Friend _Gx As New GpsExif.Coord   ' fonctions d'accès à la lib LibGpsExif
    Friend _Ut As New GpsExif.Util   ' fonctions utilitaires de la lib LibGpsExif

#Region "  Initialisations"
    ' *****************************************************************************
    ' *                      MODULES D'INITIALISATION                             *
    ' *****************************************************************************

    Private Sub frmEXIF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' These display texts are the ones CarRefToText produces and TextToSgnRef accepts, so a
        ' reference written to a combo reads back with the same sign.
        cbLatRef.Items.Add("Nord")
        cbLatRef.Items.Add("Sud")

        CbLonRef.Items.Add("Est")
        CbLonRef.Items.Add("Ouest")

        CbALtRef.Items.Add("Plus")
        CbALtRef.Items.Add("Moins")

        ' With no saved setting, the first run shows seconds to two decimals, not the field's
        ' initial "D0M0S0".
        _fmtAffRw = GetSetting("RwGpsExif", "GpsParams", "FmtRw", "D0M0S2")
        bxtFormat.Text = _fmtAffRw

        _options = GetSetting("RwGpsExif", "GpsParams", "_Options", "Maintien")

        ' The flag is stored as the text of CStr(Boolean), which CBool parses back.
        _LmUAuto = CBool(GetSetting("RwGpsExif", "GpsParams", "_LmUAuto", CStr(True)))

        If _LmUAuto Then
            _TlocMoinsUtc = claTimeZone.GetTlocMoinsUtc() / 3600
        Else
            _TlocMoinsUtc = CDbl(GetSetting("RwGpsExif", "GpsParams", "_TLocMoinsUtc", "1"))
        End If

        ' Setting this text raises txtLocUtC_TextChanged, which parses it again and saves it as
        ' "_TLocMoinsUtc", so a computed offset is also written to the settings.
        bxtTLocMoinsUtC.Text = CStr(_TlocMoinsUtc)

        mnuOptionsTlocMutcAuto.Checked = _LmUAuto

        ' The form keeps its own copy of the offset; _Gx receives it here and again in
        ' BtBatchWrite_Click, not on each edit of the box.
        _Gx.TlocMoinsUtc = _TlocMoinsUtc

        _MapDatum = GetSetting("RwGpsExif", "GpsParams", "_MapDatum", "WGS84")
        bxtMapDatum.Text = _MapDatum

        ' Initialisation du contenu de la ListImg
        ListImg.Columns.Add("NomFichier", 180, HorizontalAlignment.Left)
        ' The column order fixes the SubItems indices used elsewhere: 0 name, 1 longitude, 2
        ' latitude, 3 altitude, 4 GPS date, 5 Exif date, 6 folder. WriteCoordInListImg and
        ' GetLwFilePath rely on these indices.
        ListImg.Columns.Add("Longitude", 70, HorizontalAlignment.Left)
        ListImg.Columns.Add("Latitude", 64, HorizontalAlignment.Left)
        ListImg.Columns.Add("Altitude", 52, HorizontalAlignment.Left)
        ListImg.Columns.Add("Dt-Hr Gps", 87, HorizontalAlignment.Left)
        ListImg.Columns.Add("Dt-Hr Exif", 87, HorizontalAlignment.Left)
        ListImg.Columns.Add("Répertoire", 190, HorizontalAlignment.Left)

        ' Initialisations des boutons Coordonnées:
        ToolTip1.SetToolTip(BtWriteSel, "Ecrire les mêmes coord. dans toutes les images sélectionnées")
        ToolTip1.SetToolTip(BtReadSel, "Lire les 3 coordonnées de l'image affichée")
        ToolTip1.SetToolTip(BtRaz, "Efface les coordonnées affichées")
        ToolTip1.SetToolTip(BtImgPrécédente, "Sélection de l'Image précédente dans la liste.")
        ToolTip1.SetToolTip(BtImgSuivante, "Sélection de l'Image suivante dans la liste.")

        ' These defaults make getCType return "11110": the coordinates and the GPS date-time are
        ' written, and the Exif date-time is not.
        CkAltitude.Checked = True
        CkGpsDH.Checked = True
        ckLatitude.Checked = True
        CkLongitude.Checked = True
        CkExifDH.Checked = False
        CkLoadImg.Checked = True
        PickerVide(True)

    End Sub

    Public Sub PickerVide(ByVal estVide As Boolean)
        ' si estVide, rend visible 1 textbox vide qui remplace le dates time picker
        ' Rem: les DateTimePickers ne permettent pas une initialisation avec dates vides.
        DtExifVide.Top = DTExifPicker.Top
        DtExifVide.Left = DTExifPicker.Left
        DtExifVide.Width = DTExifPicker.Width
        DtExifVide.Height = DTExifPicker.Height

        DtGpsVide.Top = DTGpsPicker.Top
        DtGpsVide.Left = DTGpsPicker.Left
        DtGpsVide.Width = DTGpsPicker.Width
        DtGpsVide.Height = DTGpsPicker.Height

        If estVide Then
            DTExifPicker.Visible = False
            DTGpsPicker.Visible = False
            DtExifVide.Visible = True
            DtGpsVide.Visible = True
        Else
            DTExifPicker.Visible = True
            DTGpsPicker.Visible = True
            DtExifVide.Visible = False
            DtGpsVide.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the boxes once and writes the same values to each selected photo. crdTyp is a
    ''' five-character mask of 1/0 flags for longitude, latitude, altitude, GPS date-time and Exif
    ''' date-time. Because ReadCoordFromBoxes takes crdTyp ByRef, a successful read replaces the
    ''' caller's mask with the checkbox mask from getCType; for example, "11110" becomes "11010"
    ''' when the altitude box does not parse.
    ''' </summary>
    Public Sub WriteSelect(ByVal ImgSelCollection As ListView.SelectedListViewItemCollection, ByVal CrdFmt As String, ByVal crdTyp As String, Optional ByVal rt As Integer = -1)
        Dim CrdLon, CrdLat, CrdAlt As Double
        Dim gdth As String = ""
        Dim itm As ListViewItem = Nothing
        Dim path_item As String = ""
        Dim cr As Boolean
        Dim ptImg As Integer
        ' Receives the Exif date-time from the xDth slot of ReadCoordFromBoxes and passes it to
        ' Write in the same position.
        Dim crdNoRef As String = ""

        ptImg = 0
        ReadCoordFromBoxes(CrdLon, CrdLat, CrdAlt, gdth, crdNoRef, crdTyp)

        For Each itm In ImgSelCollection
            path_item = GetLwFilePath(itm)

            If CkMapDatum.Checked Then
                ' The datum tag is rewritten only when it differs from _MapDatum, in the photo
                ' opened here, and reaches the file with the Write below, which reuses it.
                _Gx.Open(path_item)
                If _Gx.ReadMapDatum <> _MapDatum Then
                    _Gx.WriteMapDatum(_MapDatum)
                End If
            End If
            ' Each selected photo is written separately, and only the ones whose call returns True
            ' are counted in ptImg.
            cr = _Gx.Write(path_item, CrdLon, CrdLat, CrdAlt, gdth, crdNoRef, CrdFmt, crdTyp)
            If cr Then 'si écriture effectuée
                ptImg = ptImg + 1
            End If
        Next

        ' The outcome test uses cr from the last photo in the loop, while the message shows the
        ' total count; with no selected photo, cr stays False and the failure message appears.
        If cr Then
            If ptImg > 1 Then
                MsgBox(CStr(ptImg) & " photos ont été écrites", MsgBoxStyle.OkOnly, "Fin d'opération.")
            Else
                MsgBox(CStr(ptImg) & " photo a été écrite", MsgBoxStyle.OkOnly, "Fin d'opération.")
            End If
        Else
            MsgBox("Echec écriture")
        End If
    End Sub

#End Region

#Region " Routines de Gestion du Ménu"
    ' *****************************************************************************
    ' *                           GESTION DU MENU                                 *
    ' *****************************************************************************

    Private Sub BtPrécédent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtImgPrécédente.Click
        ' Focus goes back to the list so that the next arrow key reaches ListImg_KeyUp.
        ImgPrécédente()
        ListImg.Select()
    End Sub

    Private Sub BtImgSuivante_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtImgSuivante.Click
        ImgSuivante()
        ListImg.Select()
    End Sub

    Private Sub mnuFichQuitter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFichierQuitter.Click
        Me.Close()
    End Sub

    Private Sub mnuFichOuvrirDossier_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFichierOuvrirDossier.Click
        OpenNewDir()
    End Sub

    ''' <summary>
    ''' The check mark is recomputed from _fmtAffRw each time the menu opens, so a format picked up
    ''' by ReadSelect is reflected too.
    ''' </summary>
    Private Sub mnuFormat_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFormat.Popup
        CocheMnuFormat(_fmtAffRw)
    End Sub

    ''' <summary>
    ''' Each format item goes through ChangeFmtRw, which saves the choice and redraws the current
    ''' boxes in it.
    ''' </summary>
    Private Sub mnuFormatD6M0S0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD6M0S0.Click
        ChangeFmtRw("D6M0S0")
    End Sub

    Private Sub mnuFormatD0M4S0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD0M4S0.Click
        ChangeFmtRw("D0M4S0")
    End Sub

    Private Sub mnuFormatD0M0S2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD0M0S2.Click
        ChangeFmtRw("D0M0S2")
    End Sub

    Private Sub mnuFormatD4M0S0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD4M0S0.Click
        ChangeFmtRw("D4M0S0")
    End Sub

    Private Sub mnuFormatD0M0S0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD0M0S0.Click
        ChangeFmtRw("D0M0S0")
    End Sub

    Private Sub mnuFormatD0M2S0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFormatD0M2S0.Click
        ChangeFmtRw("D0M2S0")
    End Sub



    ''' <summary>
    ''' Appends one photo to the end of the list, keeping the rows already there, and makes it the
    ''' displayed row.
    ''' </summary>
    Private Sub mnuFichierOuvrirFicSeul_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFichierOuvrirFicSeul.Click
        Dim i As Integer = 0
        Dim s As String = ""
        Dim rep As String = ""

        If Not OpenNewFich() Then Exit Sub

        ' Because it is taken before Add, the old count is the index of the new row: with 12 rows,
        ' the new one is row 12.
        _PtSel = ListImg.Items.Count
        If System.IO.File.Exists(_filepath) Then
            s = My.Computer.FileSystem.GetName(_filepath)
            rep = My.Computer.FileSystem.GetParentPath(_filepath)
        End If

        ' The name, five empty coordinate/date columns and the folder give the seven subitems that
        ' GetLwFilePath reads at indices 0 and 6. If the chosen file is gone, s and rep stay empty
        ' and LoadCoord clears the boxes.
        ListImg.Items.Add(s)
        For i = 1 To 5
            ListImg.Items(_PtSel).SubItems.Add("")
        Next
        ListImg.Items(_PtSel).SubItems.Add(rep)

        LoadPict(_filepath, Pict)
        LoadCoord(_PtSel, _PtSel, _options)

        ListImg.Items(_PtSel).Selected = True
        ListImg.Select()
    End Sub

    ''' <summary>
    ''' Switches to automatic reading and refreshes the displayed row at once, so the boxes fill
    ''' without moving the selection. With no row, the preview is dropped, and the empty Catch also
    ''' absorbs disposing a missing image.
    ''' </summary>
    Private Sub mnuOptionsLectureAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptionsLectureAuto.Click
        CocheMnuOptions("LecAuto", _LmUAuto)
        If _PtSel = -1 Then
            Try
                Pict.Image.Dispose()
                Pict.Image = Nothing
            Catch
            End Try
        Else
            Try
                _filepath = GetLwFilePath(_PtSel)
                LoadCoord(_PtSel, _PtSel, _options)
            Catch
            End Try
        End If
    End Sub

    Private Sub mnuOptions_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.Popup
        CocheMnuOptions(_options, _LmUAuto)
    End Sub

    ''' <summary>
    ''' Moves one row up and does nothing at row 0 or with no row. The old row is deselected first
    ''' so the highlight follows _PtSel.
    ''' </summary>
    Public Sub ImgPrécédente()
        If _PtSel <= -1 Then
            _PtSel = -1
        End If
        If _PtSel <= 0 Then Exit Sub

        ListImg.Items(_PtSel).Selected = False

        _PtSel = _PtSel - 1

        ' The path is rebuilt from the row, so _filepath, which the Tags menus use, names the
        ' photo shown.
        _filepath = GetLwFilePath(_PtSel)

        LoadPict(_filepath, Pict)
        LoadCoord(_PtSel, _PtSel, _options)

        ListImg.Items(_PtSel).Selected = True
        ListImg.Items(_PtSel).EnsureVisible()
        ListImg.Select()
    End Sub

    ''' <summary>
    ''' Moves one row down and stops at the last row, loading in the same order as ImgPrécédente:
    ''' path, preview, coordinates, then selection and scrolling.
    ''' </summary>
    Public Sub ImgSuivante()
        If _PtSel <= -1 Then
            _PtSel = -1
        End If
        If _PtSel >= ListImg.Items.Count - 1 Then Exit Sub

        ListImg.Items(_PtSel).Selected = False

        _PtSel = _PtSel + 1

        _filepath = GetLwFilePath(_PtSel)

        LoadPict(_filepath, Pict)
        LoadCoord(_PtSel, _PtSel, _options)

        ListImg.Items(_PtSel).Selected = True
        ListImg.Items(_PtSel).EnsureVisible()
        ListImg.Select()
    End Sub

    ''' <summary>
    ''' Records the reading mode and its menu check marks, and saves both the mode and the field
    ''' _LmUAuto to the settings. Any Opt other than "LecAuto" (case ignored) becomes "Maintien";
    ''' for example, "BlankAuto" is stored as "Maintien".
    ''' </summary>
    Public Sub CocheMnuOptions(ByVal Opt As String, ByVal LmU As Boolean)
        _options = Opt
        mnuOptionsLectureAuto.Checked = False
        mnuOptionsMaintienAuto.Checked = False


        Select Case Opt
            Case "LecAuto"
                mnuOptionsLectureAuto.Checked = True
            Case Else
                mnuOptionsMaintienAuto.Checked = True
                _options = "Maintien"
        End Select

        SaveSetting("RwGpsExif", "GpsParams", "_Options", _options)
        SaveSetting("RwGpsExif", "GpsParams", "_LmUAuto", CStr(_LmUAuto))
    End Sub

    ''' <summary>
    ''' A format outside the six listed, such as "D0M0S4" from a photo read by ReadSelect, checks
    ''' the "Autre" item.
    ''' </summary>
    Public Sub CocheMnuFormat(ByVal Fmt As String)
        ' coche  le radiobouton adéquat des FORMAT d'affichage des Coordonnées dans RWGPSEXIF
        mnuFormatD6M0S0.Checked = False
        mnuFormatD0M4S0.Checked = False
        mnuFormatD0M0S2.Checked = False
        mnuFormatD4M0S0.Checked = False
        mnuFormatD0M2S0.Checked = False
        mnuFormatD0M0S0.Checked = False
        mnuFormatAutre.Checked = False

        Select Case Fmt
            Case "D6M0S0"
                mnuFormatD6M0S0.Checked = True
            Case "D0M4S0"
                mnuFormatD0M4S0.Checked = True
            Case "D0M0S2"
                mnuFormatD0M0S2.Checked = True
            Case "D4M0S0"
                mnuFormatD4M0S0.Checked = True
            Case "D0M2S0"
                mnuFormatD0M2S0.Checked = True
            Case "D0M0S0"
                mnuFormatD0M0S0.Checked = True
            Case Else
                mnuFormatAutre.Checked = True
        End Select

    End Sub

    ''' <summary>
    ''' Re-reads the boxes in whatever layout they currently show and redraws them in the new
    ''' format. Example: 45, 30 and 36 in the boxes with "D4M0S0" give 45 + 30/60 + 36/3600 = 45.51,
    ''' shown as "45.5100" in the degrees box, with minutes and seconds disabled and set to "0".
    ''' CSng limits the read to single precision, about seven significant digits.
    ''' </summary>
    Public Sub ChangeFmtRw(ByVal fmt As String)
        Dim Gps_Alt As Double
        Dim gdth As String = ""
        Dim crdTyp As String
        Dim Gps_Lat, Gps_Lon As Double
        Dim xdth As String = ""

        _fmtAffRw = fmt
        bxtFormat.Text = fmt
        SaveSetting("RwGpsExif", "GpsParams", "FmtRw", _fmtAffRw)

        ' The mask is needed only as a ByRef argument, and ReadCoordFromBoxes overwrites it with
        ' the checkbox mask.
        crdTyp = "11110"  ' format externe dans la box
        ReadCoordFromBoxes(Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth, crdTyp)
        WriteCoordInBoxes(Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth, _fmtAffRw)
    End Sub

#End Region

#Region " Routines de Gestion des Listes et Tableaux"
    ''' <summary>
    ''' A single pattern, passed as the wildcard list to GetFiles in LoadDir.
    ''' </summary>
    Public Function Filtre() As String()
        Dim filtres(0) As String
        filtres(0) = "*.jpg"
        Return filtres
    End Function

    ''' <summary>
    ''' Rebuilds ListImg from the top level of _dirPath and selects filePAth if it is in the list,
    ''' or row 0 otherwise. Callers pass the field _PtSel as pti, so it is updated in place. Returns
    ''' True only when the folder exists, holds at least one match and the chosen file exists;
    ''' otherwise filePAth is "" and pti is -1.
    ''' </summary>
    Public Function LoadDir(ByVal DirPath As String, ByRef filePAth As String, ByRef pti As Integer, ByVal options As String) As Boolean
        'ouvre le répertoire spécifié,et place les fichiers trouvés par ordre alphabétique, 
        ' dans les sources images de la Combo box: ImgCombo.Items, 
        ' et affiche la 1° image disponible si aucune image n'est affichée
        ' Renvoie : True si fichiers trouvés, sinon False
        Dim f As String
        Dim s As String
        Dim rep As String
        Dim i As Integer
        Dim ptx As Integer = -1
        Dim detect As Boolean = False

        pti = -1
        If System.IO.Directory.Exists(_dirPath) Then
            ListImg.Items.Clear()

            ' Subitem 6 gets the folder from GetParentPath, so rows built here and by
            ' mnuFichierOuvrirFicSeul give paths in the same form.
            For Each f In My.Computer.FileSystem.GetFiles(_dirPath, FileIO.SearchOption.SearchTopLevelOnly, Filtre)
                ptx = ptx + 1
                s = My.Computer.FileSystem.GetName(f)
                rep = My.Computer.FileSystem.GetParentPath(f)
                ListImg.Items.Add(s)
                For i = 1 To 6
                    ListImg.Items(ptx).SubItems.Add("")
                Next
                ListImg.Items(ptx).SubItems(6).Text = rep

                ' The comparison ignores case, so a saved path that differs only in case still
                ' finds its row; only the first match counts.
                If Not detect And filePAth = f Then
                    detect = True
                    pti = ptx
                End If
                ' In automatic mode, each photo is read as it is listed. Until the match is found,
                ' pti is -1, so earlier rows fill only their list columns; at the matching row,
                ' ptx equals pti and the boxes are filled too.
                If options = "lecAuto" Then
                    LoadCoord(ptx, pti, options)
                End If
            Next

            LoadDir = True
            ' The wait window is closed if frmEXIF_Shown opened it, and the empty Catch ignores a
            ' close that fails.
            Try
                FrmWait.Close()
            Catch
            End Try

        Else
            LoadDir = False
            Exit Function
        End If

        If ListImg.Items.Count > 0 Then
            ' With no match, the first row becomes the displayed photo.
            If detect = False Then
                filePAth = GetLwFilePath(0)
                pti = 0
            End If
            If My.Computer.FileSystem.FileExists(filePAth) Then
                LoadPict(filePAth, Pict)
                LoadCoord(_PtSel, _PtSel, options)
            Else
                filePAth = ""
                pti = -1
                LoadDir = False
            End If
        Else
            filePAth = ""
            pti = -1
            LoadDir = False
        End If

    End Function

    Public Sub OpenIniDir()
        Dim cr As Boolean
        Dim path As String
        Dim path_init As String

        ' Goes three folders above the startup folder and into "Exemples": with a startup path
        ' R\a\b\c, the result is R\Exemples plus a separator, which is where the sample photo is
        ' looked for.
        path_init = My.Computer.FileSystem.GetParentPath(Application.StartupPath)
        path_init = My.Computer.FileSystem.GetParentPath(path_init)
        path_init = IO.Path.Combine(My.Computer.FileSystem.GetParentPath(path_init), "Exemples") & IO.Path.DirectorySeparatorChar

        ' Lecture du dernier fichier utilisé:
        path = path_init & "Adonis pyrenaica - ncGa0832.JPG"

        ' The last photo path saved in the settings is used unless it names the "Aquilegia alpina"
        ' sample or no longer exists, in which case the sample path is used.
        _filepath = GetSetting("RwGpsExif", "GpsParams", "_filepath", path)
        If InStr(_filepath, "Aquilegia alpina", CompareMethod.Text) > 0 Then _filepath = path
        If Not My.Computer.FileSystem.FileExists(_filepath) Then _filepath = path
        _dirPath = My.Computer.FileSystem.GetParentPath(_filepath)

        cr = LoadDir(_dirPath, _filepath, _PtSel, _options)

        ' The settings are updated only when LoadDir found and showed a photo.
        If cr Then
            SaveSetting("RwGpsExif", "GpsParams", "_DirPath", _dirPath)
            SaveSetting("RwGpsExif", "GpsParams", "_filepath", _filepath)
        End If

    End Sub

    Public Sub SelectItem(ByVal P As Integer)
        ListImg.Focus()
        ListImg.Items(P).Selected = True
        ListImg.Select()
    End Sub

    ''' <summary>
    ''' Lets the user pick a folder and reloads the list from it; _filepath is cleared so that
    ''' LoadDir shows the first row.
    ''' </summary>
    Public Sub OpenNewDir()
        Dim dlg As New FolderBrowserDialog()

        Try
            With dlg
                .Description = "Sélectionnez le dossier de Photos."
                .ShowNewFolderButton = True
                If .ShowDialog = DialogResult.OK Then
                    _dirPath = .SelectedPath
                    _filepath = ""

                    LoadDir(_dirPath, _filepath, _PtSel, _options)

                    ' These are saved even when LoadDir returns False, in which case _filepath is
                    ' "".
                    SaveSetting("RwGpsExif", "GpsParams", "_DirPath", _dirPath)
                    SaveSetting("RwGpsExif", "GpsParams", "_filepath", _filepath)
                    ' The boxes are cleared after loading, and the preview and coordinates are
                    ' loaded again below, so automatic reading fills them anew.
                    RazBoxCoord()
                End If
            End With
        Catch ex As Exception
            ' Any exception from the dialog or from loading is shown and ends the call before the
            ' reload below.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End Try

        If My.Computer.FileSystem.FileExists(_filepath) Then
            LoadPict(_filepath, Pict)
            LoadCoord(_PtSel, _PtSel, _options)
        End If

    End Sub

    Public Function OpenNewFich() As Boolean
        ' On Cancel, _filepath keeps its previous value and False is returned.
        Dim dlg As New OpenFileDialog
        OpenNewFich = False

        With dlg
            .Filter = "Image Files(*.jpg)|*.JPG"
            .ShowReadOnly = False
            'on demande à l'utilisateur le nom du fichier 
            If .ShowDialog() <> DialogResult.Cancel Then
                _filepath = .FileName
                OpenNewFich = True
            End If
        End With

    End Function

    ''' <summary>
    ''' Joins the folder (subitem 6) and the name (subitem 0) with the platform separator:
    ''' "C:\Photos" and "a.jpg" give "C:\Photos\a.jpg". An index outside the list throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetLwFilePath(ByVal ptSel As Integer) As String
        Dim s As String
        s = ListImg.Items(ptSel).SubItems(6).Text & IO.Path.DirectorySeparatorChar & ListImg.Items(ptSel).SubItems(0).Text
        Return s
    End Function

    ''' <summary>
    ''' Does the same joining for a row object, for callers that iterate over the selected items.
    ''' </summary>
    Public Function GetLwFilePath(ByVal imgItem As ListViewItem) As String
        Dim s As String
        s = imgItem.SubItems(6).Text & IO.Path.DirectorySeparatorChar & imgItem.SubItems(0).Text
        Return s
    End Function

    ''' <summary>
    ''' PtCrt is the row whose photo is read, and PtSel is the displayed row. In automatic reading,
    ''' the boxes are written only when the two are equal, while the list row is written in both
    ''' cases. The branch is chosen by the field _options. A row whose file is missing clears
    ''' _filepath, the path box and the coordinate boxes.
    ''' </summary>
    Public Sub LoadCoord(ByVal PtCrt As Integer, ByVal PtSel As Integer, ByVal opt As String)
        Dim Gps_Alt As Double
        Dim gdth As String = ""
        Dim f As String
        Dim Gps_Lat, Gps_Lon As Double
        Dim xdth As String = ""


        f = GetLwFilePath(PtCrt)
        If System.IO.File.Exists(f) Then

            txt_filepath.Text = f ' affiche le nom du fichier dans la textbox nommée 

            Select Case _options
                Case "LecAuto"
                    _Gx.Read(f, Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth, _fmtAffRw, "")

                    ' on affiche l'image affichée du prog, et ses coordonnées dans box0
                    If PtSel = PtCrt Then
                        WriteCoordInBoxes(Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth, _fmtAffRw)
                        ' on réécrit également les coordonnées dans la ligne correspondant
                        ' à l'image affiché par le prog dans la ListImg
                        WriteCoordInListImg(PtCrt, Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth)
                    Else
                        WriteCoordInListImg(PtCrt, Gps_Lon, Gps_Lat, Gps_Alt, gdth, xdth)
                    End If
                Case "BlankAuto"
                    RazBoxCoord()
                    Me.Refresh()
                Case "Maintien"
                    Me.Refresh()
            End Select

            ' Re-selecting the displayed row keeps the highlight on it after the reads above.
            If PtCrt = PtSel Then
                ListImg.Focus()
                ListImg.Items(PtSel).Selected = True
                ListImg.Select()
                Me.Refresh()
            End If
        Else
            _filepath = ""
            txt_filepath.Text = ""
            RazBoxCoord()
            Me.Refresh()
        End If
    End Sub

    Public Sub RazBoxCoord()
        Dim pfxe As String
        Dim Obj, eObj As Control

        For Each Obj In Me.Controls
            If Mid(Obj.Name, 1, 4) = "Gbox" Then
                For Each eObj In Obj.Controls
                    pfxe = Strings.Left(eObj.Name, 2)
                    Select Case pfxe
                        Case "tx", "cb"
                            eObj.Text = ""
                    End Select
                Next
            End If
        Next

        PickerVide(True)
    End Sub

#End Region

#Region " Routines d'écriture dans les f. de saisis, et de listimg"

    ''' <summary>
    ''' Builds a custom format of "0." plus n zeros and applies VB Format, so rounding and the
    ''' decimal separator follow the current culture: v = 3.14159 with n = 2 gives "3.14", with a
    ''' point or a comma.
    ''' </summary>
    Private Function fmtNb(ByVal v As Double, ByVal n As Integer) As String
        'convertit v en n décimales
        Dim f As String = "0."
        Dim i As Integer

        For i = 1 To n
            f = f & "0"
        Next
        Return Format(v, f)
    End Function

    ''' <summary>
    ''' Writes the three coordinates, then the two date-times into the pickers, which are made
    ''' visible first. An invalid date string becomes the null date before GetDTfromExifDT converts
    ''' it.
    ''' </summary>
    Public Sub WriteCoordInBoxes(ByVal lon As Double, ByVal Lat As Double, ByVal Alt As Double, ByVal gDth As String, ByVal xDth As String, ByVal CrdFmt As String)
        ' écrit les coordonnées dans les f.de saisis et dans les heures de saisis
        Dim Fx As Boolean = False
        Dim s() As String = Nothing

        ' Ecriture Coord: lon, lat, alt:
        WriteLongitudeInBoxes(lon, CrdFmt)
        WriteLatitudeInBoxes(Lat, CrdFmt)
        WriteAltitudeInBoxes(Alt, CrdFmt)
        ' This writes to the row at _PtSel, whatever row the coordinates came from; -1, once
        ' the list is emptied, has no row.
        If _PtSel > -1 Then ListImg.Items(_PtSel).SubItems(3).Text = CStr(Alt)

        ' Ecriture DHeure Exif
        Fx = GpsExif.Util.VerfStrDateTime(xDth, True)

        If Not Fx Then xDth = _DateTimeNull

        PickerVide(False)

        DTExifPicker.Value = _Ut.GetDTfromExifDT(xDth)

        ' Ecriture DHeure Gps
        Fx = GpsExif.Util.VerfStrDateTime(gDth, True)
        If Not Fx Then gDth = _DateTimeNull
        Try
            ' Splitting on a space must give exactly a date and a time; any other count, such as a
            ' date with no time, resets both parts to the null values.
            s = Split(gDth, " ")
        Catch
        End Try

        If UBound(s) <> 1 Then
            ReDim s(1)
            s(0) = _DateNull
            s(1) = _TimeNull
        End If

        ' Slash-separated dates become colon-separated, so a date written yyyy/MM/dd is passed on
        ' as yyyy:MM:dd.
        s(0) = Replace(s(0), "/", ":")  ' on force Date Decimale avec ":"
        DTGpsPicker.Value = _Ut.GetDTfromExifDT(s(0) & " " & s(1))

        ' Affichage CrdFmt
        bxtFormat.Text = CrdFmt
    End Sub

    ''' <summary>
    ''' Writes the raw CStr of each Double, at full precision and not in _fmtAffRw, into columns 1
    ''' to 5; a date-time of "0:0:0" is shown as an empty cell.
    ''' </summary>
    Public Sub WriteCoordInListImg(ByVal Pt As Integer, ByVal lon As Double, ByVal Lat As Double, ByVal Alt As Double, ByVal gDth As String, ByVal xDth As String)
        ListImg.Items(Pt).SubItems(1).Text = CStr(lon)
        ListImg.Items(Pt).SubItems(2).Text = CStr(Lat)
        ListImg.Items(Pt).SubItems(3).Text = CStr(Alt)
        If gDth = "0:0:0" Then
            gDth = ""
        End If
        ListImg.Items(Pt).SubItems(4).Text = gDth
        If xDth = "0:0:0" Then
            xDth = ""
        End If
        ListImg.Items(Pt).SubItems(5).Text = xDth
    End Sub

    ''' <summary>
    ''' Splits signed decimal degrees into the three latitude boxes using the digits at positions 2,
    ''' 4 and 6 of Fmt. The sign gives Nord for a value above zero and Sud otherwise, zero included,
    ''' and the magnitude is used after that. Example with Fmt "D0M0S2" and -43.2625: 155745
    ''' seconds, 43 degrees, 945 seconds left, 15 minutes, 45 seconds, shown as 43, 15 and "45.00"
    ''' with Sud.
    ''' </summary>
    Public Sub WriteLatitudeInBoxes(ByVal deg As Double, ByVal Fmt As String)
        Dim SgnRef As String
        Dim dg As Double
        Dim f As String
        Dim mn As Double
        Dim sc As Double
        Dim nc As Integer = 0

        ' on découpe le format
        f = Mid(Fmt, 2, 1) & Mid(Fmt, 4, 1) & Mid(Fmt, 6, 1)
        sc = deg * 3600
        If sc > 0 Then
            SgnRef = "N"
        Else
            SgnRef = "S"
        End If

        If SgnRef = "S" Then
            sc = -sc ' car toutes les valeurs sont positives pour les casetexte
        End If
        cbLatRef.Text = CarRefToText(SgnRef)

        ' "000" shows whole units in every box; Int truncates the seconds, so 12.9 seconds shows
        ' as 12.
        Select Case f
            Case "000"
                txtLatDeg.Enabled = True
                txtLatMin.Enabled = True
                txtLatSec.Enabled = True
                dg = Int(sc / 3600)
                txtLatDeg.Text = CStr(dg)
                sc = sc - dg * 3600
                mn = Int(sc / 60)
                txtLatMin.Text = CStr(mn)
                sc = sc - mn * 60
                nc = CInt(Mid(Fmt, 6, 1))
                txtLatSec.Text = CStr(Int(sc))
            Case Else
                ' A non-zero seconds digit takes priority: degrees and minutes are whole, and only
                ' the seconds get decimals. Otherwise, a non-zero degrees digit shows decimal
                ' degrees alone ("D6M0S0": 43.2625 gives "43.262500") and the minutes digit is
                ' ignored. If neither applies, the result is whole degrees and decimal minutes
                ' ("D0M4S0": 43 and "15.7500").
                Select Case Mid(Fmt, 6, 1)
                    Case "0"
                        If Mid(Fmt, 2, 1) <> "0" Then
                            txtLatDeg.Enabled = True
                            txtLatSec.Enabled = False
                            txtLatMin.Enabled = False
                            dg = sc / 3600
                            nc = CInt(Mid(Fmt, 2, 1))
                            txtLatDeg.Text = fmtNb(dg, nc)
                            txtLatMin.Text = "0"
                            txtLatSec.Text = "0"
                        Else
                            txtLatDeg.Enabled = True
                            txtLatMin.Enabled = True
                            txtLatSec.Enabled = False
                            dg = Int(sc / 3600) 'pour être plus précis
                            txtLatDeg.Text = CStr(dg)
                            sc = sc - dg * 3600
                            mn = sc / 60
                            nc = CInt(Mid(Fmt, 4, 1))
                            txtLatMin.Text = fmtNb(mn, nc)
                            txtLatSec.Text = "0"
                        End If
                    Case Else
                        txtLatDeg.Enabled = True
                        txtLatMin.Enabled = True
                        txtLatSec.Enabled = True
                        dg = Int(sc / 3600)
                        txtLatDeg.Text = CStr(dg)
                        sc = sc - dg * 3600
                        mn = Int(sc / 60)
                        txtLatMin.Text = CStr(mn)
                        sc = sc - mn * 60
                        nc = CInt(Mid(Fmt, 6, 1))
                        txtLatSec.Text = fmtNb(sc, nc)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same splitting as WriteLatitudeInBoxes, with Est for values above zero and Ouest
    ''' otherwise, zero included.
    ''' </summary>
    Public Sub WriteLongitudeInBoxes(ByVal deg As Double, ByVal Fmt As String)
        Dim SgnRef As String
        Dim dg As Double
        Dim f As String
        Dim mn As Double
        Dim sc As Double
        Dim nc As Integer = 0

        ' on découpe le format
        f = Mid(Fmt, 2, 1) & Mid(Fmt, 4, 1) & Mid(Fmt, 6, 1)
        sc = deg * 3600
        If sc > 0 Then
            SgnRef = "E"
        Else
            SgnRef = "W"
        End If

        If SgnRef = "W" Then
            sc = -sc ' car toutes les valeurs sont positives pour les casetexte
        End If
        CbLonRef.Text = CarRefToText(SgnRef)

        Select Case f
            Case "000"
                txtLonDeg.Enabled = True
                txtLonMin.Enabled = True
                TxtLonSec.Enabled = True
                dg = Int(sc / 3600)
                txtLonDeg.Text = CStr(dg)
                sc = sc - dg * 3600
                mn = Int(sc / 60)
                txtLonMin.Text = CStr(mn)
                sc = sc - mn * 60
                nc = CInt(Mid(Fmt, 6, 1))
                TxtLonSec.Text = CStr(Int(sc))
            Case Else
                Select Case Mid(Fmt, 6, 1)
                    Case "0"
                        TxtLonSec.Enabled = False
                        If Mid(Fmt, 2, 1) <> "0" Then
                            txtLonDeg.Enabled = True
                            txtLonMin.Enabled = False
                            TxtLonSec.Enabled = False
                            dg = sc / 3600
                            nc = CInt(Mid(Fmt, 2, 1))
                            txtLonDeg.Text = fmtNb(dg, nc)
                            txtLonMin.Text = "0"
                            TxtLonSec.Text = "0"
                        Else
                            txtLonDeg.Enabled = True
                            txtLonMin.Enabled = True
                            TxtLonSec.Enabled = False
                            dg = Int(sc / 3600) 'pour être plus précis
                            txtLonDeg.Text = CStr(dg)
                            sc = sc - dg * 3600
                            mn = sc / 60
                            nc = CInt(Mid(Fmt, 4, 1))
                            txtLonMin.Text = fmtNb(mn, nc)
                            TxtLonSec.Text = "0"
                        End If
                    Case Else
                        txtLonDeg.Enabled = True
                        txtLonMin.Enabled = True
                        TxtLonSec.Enabled = True
                        dg = Int(sc / 3600)
                        txtLonDeg.Text = CStr(dg)
                        sc = sc - dg * 3600
                        mn = Int(sc / 60)
                        txtLonMin.Text = CStr(mn)
                        sc = sc - mn * 60
                        nc = CInt(Mid(Fmt, 6, 1))
                        TxtLonSec.Text = fmtNb(sc, nc)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Altitude gets two decimals whatever Fmt says. The sign goes through "0"/"1": a value above
    ''' zero is Plus, and zero or below is Moins with the magnitude shown, so -12.5 gives "12.50"
    ''' with Moins.
    ''' </summary>
    Public Sub WriteAltitudeInBoxes(ByVal alt As Double, ByVal Fmt As String)
        Dim SgnRef As String

        If alt > 0 Then
            SgnRef = "0"
        Else
            SgnRef = "1"
            alt = -alt
        End If

        txtAltitude.Enabled = True
        txtAltitude.Text = fmtNb(alt, 2)

        CbALtRef.Text = CarRefToText(SgnRef)

    End Sub

    ''' <summary>
    ''' Turns a combo text or a reference letter into +1 or -1. Matching ignores case, "O" is also
    ''' accepted for west, and unknown text, including "" and "NoRef", counts as +1.
    ''' </summary>
    Public Function TextToSgnRef(ByVal txt As String) As Double
        Select Case txt
            Case "Nord", "N"
                TextToSgnRef = 1
            Case "Sud", "S"
                TextToSgnRef = -1
            Case "Est", "E"
                TextToSgnRef = 1
            Case "Ouest", "W", "O"
                TextToSgnRef = -1
            Case "Plus", "0"
                TextToSgnRef = 1
            Case "Moins", "1"
                TextToSgnRef = -1
            Case Else ' cas erreur: pas de blocage
                TextToSgnRef = 1
        End Select
    End Function

    ''' <summary>
    ''' Gives the one-character reference ("N", "S", "E", "W", "0", "1") for the same inputs;
    ''' unknown text gives "X".
    ''' </summary>
    Public Function TextToCarRef(ByVal txt As String) As String
        Select Case txt
            Case "Nord", "N"
                TextToCarRef = "N"
            Case "Sud", "S"
                TextToCarRef = "S"
            Case "Est", "E"
                TextToCarRef = "E"
            Case "Ouest", "W", "O"
                TextToCarRef = "W"
            Case "Plus", "0"
                TextToCarRef = "0"
            Case "Moins", "1"
                TextToCarRef = "1"
            Case Else ' cas erreur: pas de blocage
                TextToCarRef = "X"
        End Select
    End Function

    ''' <summary>
    ''' CSng parses with the current culture. Any empty or non-numeric degree, minute or second box
    ''' throws, zeroes every output and returns False. A bad altitude alone leaves alt unchanged
    ''' and clears the altitude flag of crdTyp, so that it is not written.
    ''' </summary>
    Public Function ReadCoordFromBoxes(ByRef lon As Double, ByRef lat As Double, ByRef alt As Double, ByRef gDth As String, ByRef xDth As String, ByRef crdTyp As String) As Boolean
        ' Lit les coordonnées dans les boxes et les reporte dans les variables dès
        ' que le format est valide. En cas d'Erreur: efface le contenu des variables
        Dim SgnRefLon, SgnRefLat, SgnRefAlt As Double
        Dim AltLue As Boolean = True

        ReadCoordFromBoxes = False

        Try
            SgnRefLon = TextToSgnRef(CbLonRef.Text)
            SgnRefLat = TextToSgnRef(cbLatRef.Text)
            SgnRefAlt = TextToSgnRef(CbALtRef.Text)

            ' Example: Ouest with 1, 30 and 36 in the boxes gives -(1 + 30/60 + 36/3600) = -1.51.
            ' Decimal values in any of the three boxes are summed as they are, so "45.51", "0" and
            ' "0" also give 45.51.
            lon = SgnRefLon * (CSng(txtLonDeg.Text) + CSng(txtLonMin.Text) / 60 + CSng(TxtLonSec.Text) / 3600)
            lat = SgnRefLat * (CSng(txtLatDeg.Text) + CSng(txtLatMin.Text) / 60 + CSng(txtLatSec.Text) / 3600)
            Try
                alt = SgnRefAlt * CSng(txtAltitude.Text)
            Catch
                AltLue = False
            End Try
            Try
                gDth = _Ut.GetExifDTfromDT(DTGpsPicker.Value)
            Catch
            End Try
            Try
                xDth = _Ut.GetExifDTfromDT(DTExifPicker.Value)
            Catch
            End Try

            crdTyp = getCType()
            ' Only the third flag, altitude, is cleared: "11110" becomes "11010".
            If Not AltLue Then crdTyp = Mid(crdTyp, 1, 2) & "0" & Mid(crdTyp, 4)
            ReadCoordFromBoxes = True
        Catch
            lat = 0
            lon = 0
            alt = 0
            gDth = ""
            xDth = ""
            ReadCoordFromBoxes = False
        End Try


    End Function

    ''' <summary>
    ''' Reverses TextToCarRef for display: letters and full words both give the word shown in the
    ''' combos, and anything else gives "NoRef".
    ''' </summary>
    Private Function CarRefToText(ByVal Car As String) As String
        Select Case Car
            Case "N", "Nord"
                CarRefToText = "Nord"
            Case "S", "Sud"
                CarRefToText = "Sud"
            Case "E", "Est"
                CarRefToText = "Est"
            Case "W", "Ouest", "O"
                CarRefToText = "Ouest"
            Case "0", "Plus"
                CarRefToText = "Plus"
            Case "1", "Moins"
                CarRefToText = "Moins"
            Case Else
                CarRefToText = "NoRef"
        End Select
    End Function

    ''' <summary>
    ''' Returns the chosen list file path and saves it as the next default, or returns "" when the
    ''' user cancels or an error occurs. A failure inside the OK branch is rethrown to the outer
    ''' Catch, which shows its message.
    ''' </summary>
    Public Function ChoixFichBatch() As String
        Dim FichBatch As String
        Dim op As New OpenFileDialog

        FichBatch = GetSetting("RwGpsExif", "GpsParams", "BatchFile", _
            "C:\Program files\GpsExif\Exemples\ExListNmea.nmea")

        Try
            With op
                .CheckFileExists = True
                .CheckPathExists = True ' le r. des listes par défaut devrait être créé
                .DefaultExt = "txt"
                .DereferenceLinks = True
                .Filter = "Fichiers liste (*.nme, *.nmea, *.pts, *.txt)|*.nme?;*.pts;*.txt"
                .Multiselect = False
                .RestoreDirectory = True
                .ShowHelp = True ' test pour vot d'aide 'Windows'
                .ShowReadOnly = False
                .ReadOnlyChecked = False
                .Title = "Désignez une liste (NMEA ou POINTS)"
                .ValidateNames = True
                .FileName = FichBatch
                If .ShowDialog = DialogResult.OK Then
                    Try
                        FichBatch = .FileName
                        SaveSetting("RwGpsExif", "GpsParams", "BatchFile", FichBatch)
                    Catch ex As Exception
                        FichBatch = ""
                        Throw ex
                    End Try
                Else
                    FichBatch = ""
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            FichBatch = ""
        End Try

        ChoixFichBatch = FichBatch

    End Function

#End Region

#Region " Routines de Lecture/Ecriture/Batch "

    ''' <summary>
    ''' Draws a scaled copy of the photo into a bitmap the size of the box, so the bitmap loaded
    ''' from the file can be disposed and the box holds only the copy.
    ''' </summary>
    Public Sub LoadPict(ByVal FilePath As String, ByVal Pict As PictureBox)
        Dim pg As Graphics = Nothing
        Dim Ytemp As Single
        Dim ip As Image = Nothing

        Try
            ' The previous preview is disposed, else each photo shown keeps its bitmap.
            ip = Pict.Image
            Pict.Image = Nothing
            ip.Dispose()
        Catch ex As Exception

        End Try

        ' With the preview turned off, the old image is still disposed and the box stays empty.
        If Not CkLoadImg.Checked Then Exit Sub

        If System.IO.File.Exists(FilePath) Then
            txt_filepath.Text = FilePath
            Dim ImgOne As New Bitmap(FilePath)
            Pict.Image = ImgOne
            Dim imgScaled As New Bitmap(Pict.Width, Pict.Height)

            pg = Graphics.FromImage(imgScaled)
            ' ce test est pour le cas ou on met juste un overview de la
            ' fenètre autorisée
            Dim Xtemp As Single = CSng((Pict.Height / ImgOne.Height) * ImgOne.Width)
            If Xtemp > Pict.Width Then
                Xtemp = Pict.Width
                Ytemp = (Pict.Width / ImgOne.Width) * ImgOne.Height
            Else
                Ytemp = Pict.Height
            End If

            Dim x1 As Single = CSng(Pict.Width / 2 - Xtemp / 2 - 1)
            Dim y1 As Single = CSng(Pict.Height / 2 - Ytemp / 2)
            Dim a1, a2 As Single

            a1 = CSng(ImgOne.Height / ImgOne.Width)
            a2 = CSng(Pict.Height / Pict.Width)

            ' Aspect ratios within 10% of each other stretch the photo to fill the box. In the
            ' example, 0.667/0.75 leaves a gap of 0.11, so the photo is not stretched.
            If Abs(1 - a1 / a2) < 0.1 Then
                Xtemp = Pict.Width
                Ytemp = Pict.Height
                x1 = 0
                y1 = 0
            End If

            pg.DrawImage(ImgOne, x1, y1, Xtemp, Ytemp)
            Pict.Image = imgScaled

            pg.Dispose()
            pg = Nothing
            ' A Bitmap built from a path keeps that file open until it is disposed; disposing the
            ' original releases the photo file, while the scaled copy stays in the box.
            ImgOne.Dispose()
            ImgOne = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Builds the five-flag mask from the checkboxes in the order longitude, latitude, altitude,
    ''' GPS date-time, Exif date-time; with all but Exif checked, it gives "11110".
    ''' </summary>
    Private Function getCType() As String

        getCType = ""
        If CkLongitude.Checked Then
            getCType = "1"
        Else
            getCType = "0"
        End If
        If ckLatitude.Checked Then
            getCType = getCType & "1"
        Else
            getCType = getCType & "0"
        End If
        If CkAltitude.Checked Then
            getCType = getCType & "1"
        Else
            getCType = getCType & "0"
        End If
        If CkGpsDH.Checked Then
            getCType = getCType & "1"
        Else
            getCType = getCType & "0"
        End If
        If CkExifDH.Checked Then
            getCType = getCType & "1"
        Else
            getCType = getCType & "0"
        End If
    End Function

    Private Sub mnuOptionsMaintienAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptionsMaintienAuto.Click
        CocheMnuOptions("Maintien", _LmUAuto)
    End Sub

    Private Sub mnuOptionsBlankAuto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CocheMnuOptions("BlankAuto", _LmUAuto)
        RazBoxCoord()
    End Sub

    ''' <summary>
    ''' The text shown is whatever _Gx.GetMessage returns for _filepath with the category key; the
    ''' WinXP and GPS items differ only by that key.
    ''' </summary>
    Private Sub mnuTagsExif_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTagsExif.Click
        Dim msg As String = ""
        msg = _Gx.GetMessage(_filepath, "Exif")
        MsgBox(msg, MsgBoxStyle.OkOnly, "Tags Exif")
    End Sub

    Private Sub mnuTagsWinXP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTagsWinXP.Click
        Dim msg As String = ""
        msg = _Gx.GetMessage(_filepath, "WinXp")
        MsgBox(msg, MsgBoxStyle.OkOnly, "Tags WinXP")
    End Sub

    Private Sub mnuTagsGps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTagsGps.Click
        Dim msg As String = ""
        msg = _Gx.GetMessage(_filepath, "Gps")
        MsgBox(msg, MsgBoxStyle.OkOnly, "Tags GPS")
    End Sub

    ''' <summary>
    ''' An empty box counts as 1 hour. Text that CDbl cannot parse puts the last valid value back,
    ''' which raises this handler again with parseable text. Each valid change is saved, including
    ''' changes made by code.
    ''' </summary>
    Private Sub txtLocUtC_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles bxtTLocMoinsUtC.TextChanged
        Dim st As String
        Try
            st = bxtTLocMoinsUtC.Text
            If st = "" Then st = "1"
            _TlocMoinsUtc = CDbl(st)
            SaveSetting("RwGpsExif", "GpsParams", "_TLocMoinsUtc", st)
        Catch
            bxtTLocMoinsUtC.Text = CStr(_TlocMoinsUtc)
        End Try
    End Sub

    Private Sub mnuPtInterrogAide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPtInterrogAide.Click
        Try
            ' The help page is looked for beside the executable and opened by the shell's default
            ' handler; any failure shows a short message.
            Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath, "AideRw.htm"))
        Catch
            MsgBox("Aide non disponible")
        End Try
    End Sub

    Private Sub mnuPtInterrogApropos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPtInterrogApropos.Click
        SplashScreen1.ShowDialog()
    End Sub

    Private Sub mnuFichiersSupprimerTout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Image = Nothing
        Pict.Image = i ' Libère le fichier affiché
        ListImg.Items.Clear()
        _PtSel = -1
        RazBoxCoord()
        txt_filepath.Text = ""

    End Sub

    ''' <summary>
    ''' Key codes 38 and 40 are the Up and Down arrows; each moves _PtSel one row and loads that
    ''' photo.
    ''' </summary>
    Private Sub ListImg_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListImg.KeyUp
        Select Case e.KeyValue
            Case 38
                ImgPrécédente()
            Case 40
                ImgSuivante()
        End Select
    End Sub

    Private Sub ListImg_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListImg.MouseUp
        Try
            ' Takes the first entry of SelectedIndices; a click that leaves nothing selected
            ' throws here, and the empty Catch ignores it.
            _PtSel = CInt(ListImg.SelectedIndices(0).ToString)

            ListImg.Items(_PtSel).Selected = True
            ListImg.Select()

            _filepath = GetLwFilePath(_PtSel)

            LoadPict(_filepath, Pict)
            LoadCoord(_PtSel, _PtSel, _options)

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads every selected photo into its list row; only the row equal to ptSel also fills the
    ''' boxes. fmtLu after that read is copied into crdFmt, which BtReadSel_Click passes ByRef as
    ''' _fmtAffRw, so reading can change the display format.
    ''' </summary>
    Public Sub ReadSelect(ByVal ImgSelCollection As ListView.SelectedListViewItemCollection, ByVal ptSel As Integer, ByRef crdFmt As String)
        Dim crdLon, crdLat, crdAlt As Double
        Dim fmtLu As String
        Dim gdth As String = ""
        Dim itm As ListViewItem = Nothing
        Dim fnp As String = ""
        Dim cr As Boolean = True
        Dim PtLog As Integer = -1
        Dim xdth As String = ""
        Dim ptImg As Integer

        fmtLu = ""
        ptImg = 0
        ' lit les coordonnées de toutes les photos sélectionnées
        For Each itm In ImgSelCollection
            PtLog = itm.Index
            fnp = GetLwFilePath(PtLog)
            ' crdLat and crdLon are passed in the first and second value positions, the same
            ' positions LoadCoord fills with its longitude and latitude variables, and are
            ' forwarded to WriteCoordInListImg and WriteCoordInBoxes in that same order.
            cr = _Gx.Read(fnp, crdLat, crdLon, crdAlt, gdth, xdth, fmtLu, "")
            WriteCoordInListImg(PtLog, crdLat, crdLon, crdAlt, gdth, xdth)
            If PtLog = ptSel Then
                crdFmt = fmtLu
                WriteCoordInBoxes(crdLat, crdLon, crdAlt, gdth, xdth, crdFmt)
            End If
            If cr Then ptImg = ptImg + 1
        Next

        ' As in WriteSelect, the message tests the last photo's result; cr starts True, so an
        ' empty selection reports "0 photo a été lue".
        If cr Then
            If ptImg > 1 Then
                MsgBox(CStr(ptImg) & " photos ont été lues", MsgBoxStyle.OkOnly, "Fin d'opération.")
            Else
                MsgBox(CStr(ptImg) & " photo a été lue", MsgBoxStyle.OkOnly, "Fin d'opération.")
            End If
        Else
            MsgBox("Echec Lecture")
        End If

        Try
            ListImg.Items(ptSel).Selected = True
            ListImg.Select()
        Catch
        End Try

    End Sub

    Private Sub BtReadSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtReadSel.Click
        Dim itc As ListView.SelectedListViewItemCollection = Nothing
        itc = ListImg.SelectedItems
        ReadSelect(itc, _PtSel, _fmtAffRw)
        ' ReadSelect may have changed _fmtAffRw, so the format box is refreshed; the new format is
        ' not saved to the settings here.
        bxtFormat.Text = _fmtAffRw
    End Sub


    Private Sub BtBatchWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtBatchWrite.Click
        Dim fichBatch As String = ""
        Dim nbPhotos As Integer
        Dim r As Integer

        If nbPhotos = 7 Then
            Exit Sub
        End If

        fichBatch = ChoixFichBatch()

        If fichBatch = "" Then Exit Sub

        ' The folder and the list file are shown for confirmation; the batch uses _dirPath, the
        ' folder of the current list.
        r = MsgBox("Dossier Photos :" & vbCrLf & _
          "   " & _dirPath & vbCrLf & _
          "Liste Coordonnées :" & vbCrLf & _
          "   " & fichBatch & vbCrLf & vbCrLf & _
          "Confirmez-vous le traitement ?", MsgBoxStyle.YesNo, "Ecriture par lot")

        _Gx.TlocMoinsUtc = CDbl(bxtTLocMoinsUtC.Text)
        If r = MsgBoxResult.Yes Then
            _Gx.BatchWrite(fichBatch, _dirPath, _fmtAffRw, True)
        End If

    End Sub

    Private Sub BtRaz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtRaz.Click
        RazBoxCoord()
        ListImg.Select()
    End Sub


    Private Sub BtWriteSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtWriteSel.Click
        Dim itc As ListView.SelectedListViewItemCollection = Nothing
        itc = ListImg.SelectedItems
        ' ReadCoordFromBoxes replaces the "11110" mask with the checkbox mask when the boxes
        ' parse.
        WriteSelect(itc, _fmtAffRw, "11110")
        ListImg.Select()
    End Sub

    Private Sub frmEXIF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        'cette opération est délicate, et heureusement Shown ne se fait qu'une
        'fois par instance de la form ...

        Me.Refresh()
        ' The wait window is shown only in automatic reading, where LoadDir reads every photo
        ' while listing. DoEvents lets it and the form paint before OpenIniDir runs on the UI
        ' thread.
        If _options = "lecAuto" Then
            FrmWait.Show()
        End If
        Application.DoEvents()
        OpenIniDir()
        Try
            FrmWait.Close()
        Catch
        End Try
    End Sub

    Private Sub bxtMapDatum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bxtMapDatum.Click
        ' changement du map datum
        _MapDatum = InputBox("Modification de l'intitulé abrégé du" & vbCrLf & _
            "Système Géodésique de Référence" & vbCrLf & _
            "Tag Exif GpsMapDatum" & vbCrLf & _
            "Défaut : RGF93 (Fr) = WGS84", "", _MapDatum)
        ' The new text is saved and then used by WriteSelect when CkMapDatum is checked.
        bxtMapDatum.Text = _MapDatum
        SaveSetting("RwGpsExif", "GpsParams", "_MapDatum", _MapDatum)
    End Sub

    Private Sub bxtLocUtC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bxtTLocMoinsUtC.Click
        'changement de HorlogeLoc-UTC
        Dim s As String
        Try
            ' In automatic mode, the offset is only displayed, not edited.
            If _LmUAuto Then
                MsgBox("Ecart HeureLoc - HeureUtc" & vbCrLf & _
                    "Calulé Automatiquement" & vbCrLf & vbCrLf & _
                    "EcartAuto = " & _TlocMoinsUtc & " Heure(s)", MsgBoxStyle.Information)
                Exit Sub
            End If
        Catch
            Exit Sub
        End Try

        Try
            s = InputBox("Modif de l'écart (en heures décimales)" & vbCrLf & _
            "'Heure Locale - Heure Universelle'", "", CStr(_TlocMoinsUtc))

            ' Cancelling or typing non-numeric text makes CDbl throw and leaves the offset
            ' unchanged; a valid value put in the box raises txtLocUtC_TextChanged, which saves
            ' it.
            _TlocMoinsUtc = CDbl(s)
            bxtTLocMoinsUtC.Text = CStr(_TlocMoinsUtc)
        Catch
        End Try

    End Sub


    Private Sub mnuOptionsTlocMutcAuto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptionsTlocMutcAuto.Click
        ' The flag and its check mark flip together and are saved. Switching automatic mode on
        ' does not recompute the offset now, because claTimeZone is consulted only in Load.
        _LmUAuto = Not mnuOptionsTlocMutcAuto.Checked
        mnuOptionsTlocMutcAuto.Checked = _LmUAuto
        CocheMnuOptions(_options, _LmUAuto)
        SaveSetting("RwGpsExif", "GpsParams", "_LmUAuto", CStr(_LmUAuto))
    End Sub

    Private Sub mnuConvUTM_To_LL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvUTM_To_LL.Click
        Dim SgnRef As Double
        Dim gdth As String = ""
        Dim alt As Double
        Dim xdth As String = ""
        Dim Lat, Lon, utc_N_S As Double
        Dim crdTyp As String = ""

        ReadCoordFromBoxes(Lon, Lat, SgnRef, gdth, xdth, crdTyp)

        Dim utm_X As Double
        Try
            _Ut.CvUTMToLL(utm_X, alt, utc_N_S, Lon, Lat, True)
            ' The boxes are rewritten with seconds to four decimals only when both values are
            ' non-zero after the conversion call.
            If Lat <> 0 And Lon <> 0 Then
                WriteLongitudeInBoxes(Lon, "D0M0S4")
                WriteLatitudeInBoxes(Lat, "D0M0S4")
            End If

        Catch
        End Try

    End Sub

    Private Sub mnuConvLL_TO_UTM_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuConvLL_TO_UTM.Click
        Dim SgnRef As Double
        Dim gdth As String = ""
        Dim alt As Double
        Dim xdth As String = ""
        Dim utc_N_S, Lat, Lon As Double
        Dim crdTyp As String = ""

        ReadCoordFromBoxes(Lon, Lat, SgnRef, gdth, xdth, crdTyp)

        Dim utm_X As Double
        Try
            _Ut.CvLLToUtm(Lon, Lat, utm_X, alt, utc_N_S, True)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Selects every row, which is the set that BtWriteSel and BtReadSel act on.
    ''' </summary>
    Private Sub mnuSélectionnerTout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSélectionnerTout.Click
        Dim itm As ListViewItem = Nothing
        For Each itm In ListImg.Items
            itm.Selected = True
        Next
        ListImg.Select()
    End Sub

    Private Sub mnuSélectDésélectTout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSélectDésélectTout.Click
        Dim itm As ListViewItem = Nothing
        For Each itm In ListImg.Items
            itm.Selected = False
        Next
        ListImg.Select()
    End Sub

    ''' <summary>
    ''' Drops the preview and all rows and sets _PtSel to -1, which ImgPrécédente and
    ''' WriteCoordInBoxes test before indexing the list; the next folder or file opened fills the
    ''' list again.
    ''' </summary>
    Private Sub mnuSélectSupprimerTout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSélectSupprimerTout.Click
        Dim i As Image = Nothing
        Pict.Image = i ' Libère le fichier affiché
        ListImg.Items.Clear()
        _PtSel = -1
        RazBoxCoord()
        txt_filepath.Text = ""
    End Sub

#End Region

End Class
