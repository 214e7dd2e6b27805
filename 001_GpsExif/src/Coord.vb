Option Compare Text
Imports System.Drawing.Imaging
Imports Microsoft.VisualBasic.FileIO

''' <summary>
''' Classe offrant les fonctions pour lire et écrire
''' les données de coordonnées, date et heures de prises de vue
''' encodés dans les entêtes
''' de fichiers images aux formats Exif (jpg, tiff(vérifie), png)
''' voir : Exif2.2 norm http://www.exif.org/specifications.html
''' </summary>
<ComClass("62355005-eaf8-4ee0-adc6-76f3aca592bf", "f5ef097b-1cf5-445e-97a7-8ea7cbf504f8", "7c0f069f-f9b9-42fa-9c03-8da5f04d891e")> _
Public Class Coord

#Region "membres visibles par COM interop"

    ''' <summary>
    ''' Coord keeps at most one image open at a time: a Bitmap over a temp copy in _imgTmp, with
    ''' its source path in _filepath. Every read and write works on that in-memory copy, and
    ''' only Save, reached through Write, changes the file on disk. The bracketed [New] is an
    ''' ordinary method that does nothing.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Sub [New]()
    End Sub

    ''' <summary>
    ''' Hours of local time minus UTC, e.g. 2 for UTC+2; fractions are allowed. Track times are
    ''' shifted by plus this value to local time, and original dates by minus this value to UTC.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Property TlocMoinsUtc() As Double
        Get
            Return _TlocMoinsUtc
        End Get
        Set(ByVal value As Double)
            _TlocMoinsUtc = value
        End Set
    End Property

    ''' <summary>
    ''' Tag that receives the Easting and Northing lines; 270 by default.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Property UTMTagId() As Integer
        Get
            Return _UTMTagID
        End Get
        Set(ByVal value As Integer)
            _UTMTagID = value
        End Set
    End Property

    ''' <summary>
    ''' Filled by Open as "2.2.0"-style text; "" before any image has been opened.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    ReadOnly Property GetExifVersion() As String
        Get
            Return _exifVersionID
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(True)> _
    ReadOnly Property GetGpsVersion() As String
        Get
            Return _gpsVersionID
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(True)> _
    Function Open(ByRef imgPath As String) As Boolean
        Dim imgcodecInfo As Imaging.ImageCodecInfo
        Dim myEncoder As Imaging.Encoder
        Dim myEncoderParameters As EncoderParameters
        Dim imgTemp As Image = Nothing

        myEncoder = System.Drawing.Imaging.Encoder.Transformation
        imgcodecInfo = GetEncoderInfo("image/jpeg")
        myEncoderParameters = New EncoderParameters(1)

        ' A different path releases the current image and its temp copy. The same path keeps
        ' the bitmap already loaded, so tag changes made in memory since the last Save survive
        ' a repeated Open.
        If _filepath <> imgPath Then
            '   nouveau fichier a ouvrir, fermer l'ancien
            Close()
        End If

        '----ouverture 
        _filepath = imgPath
        If ImgIsOpen() = True Then
            '   si image est deja ouverte alors rien à faire
            Return True
        Else
            ' The bitmap is built on a temporary copy, not on the source file, because GDI+
            ' keeps the file behind a loaded Bitmap locked. Working on the copy leaves the
            ' source free for Save to move and replace. A copy left by Read, which drops the
            ' bitmap but keeps the path, is deleted first.
            Close()
            _fileTemp = My.Computer.FileSystem.GetTempFileName

            Select Case System.IO.File.Exists(_filepath)
                Case False
                    MsgBox("Erreur nom fichier" & Chr(13) & Chr(10) & _filepath)
                Case True
                    Try
                        '   effacer le fichier temporaire s'il existe
                        My.Computer.FileSystem.DeleteFile(_fileTemp)
                    Catch
                    End Try

                    imgTemp = Image.FromFile(_filepath)

                    '   copier l'image
                    myEncoderParameters.Param(0) = New EncoderParameter(myEncoder, 13L)
                    ' The working copy is always written by the JPEG encoder, whatever the
                    ' extension of the source.
                    imgTemp.Save(_fileTemp, imgcodecInfo, myEncoderParameters)
                    '   fermer avant effacement
                    Try
                        ' The source must be disposed before anything else, because
                        ' Image.FromFile keeps its file open until Dispose.
                        imgTemp.Dispose() '  image source
                        imgTemp = Nothing
                    Catch
                    End Try

                    If My.Computer.FileSystem.FileExists(_fileTemp) = False Then
                        GoTo ErrImg
                    End If
                    '   image se trouve maintenant dans une image temporaire
                    Try
                        '   charger l'image à traiter
                        _imgTmp = New Drawing.Bitmap(_fileTemp)
                    Catch
                        GoTo ErrImg
                    End Try

                    ' Reading the versions below also adds ExifVersion and GpsVersionID tags
                    ' to the in-memory copy when the image has none. They reach the disk only
                    ' if Save runs later.
                    If _imgTmp Is Nothing Then
                        _filepath = ""
                    Else
                        '   ouverture OK, lire les versions de jeux de "TAGs" exif gps
                        _exifVersionID = Me.ReadExifVersion()
                        _gpsVersionID = Me.ReadGpsVersion()
                        Return True
                    End If
            End Select
ErrImg:
            _filepath = ""
            Return False
        End If
    End Function

    ''' <summary>
    ''' Outputs decimal degrees with south and west negative, altitude negative below sea level,
    ''' GDth the GPS date-time, XDth the original date, and CrdFmt the stored latitude format
    ''' such as "D0M4S0".
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Function Read( _
    ByRef filepath As String, _
    ByRef Lon As Double, ByRef Lat As Double, ByRef Alt As Double, _
    ByRef GDth As String, ByRef XDth As String, ByRef CrdFmt As String, _
    Optional ByRef GpsMsg As String = "") As Boolean

        '   relecture des données
        Read = False
        '   fermer l'image
        Try
            ' Disposing the bitmap while keeping _filepath makes Open reload the file from
            ' disk. Read therefore returns what is saved, not changes still held in memory;
            ' exceptions when nothing is open are ignored.
            _imgTmp.Dispose()
        Catch
        End Try
        Try
            _imgTmp = Nothing
        Catch
        End Try
        Open(filepath)
        Read = Me.ReadGpsCrdAndDat(Lon, Lat, Alt, GDth, XDth, CrdFmt, GpsMsg)

    End Function


    ''' <summary>
    ''' Tag 18 of the GPS block, written NUL-terminated and only in memory until Save.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Sub WriteMapDatum(ByVal MapDatum As String)
        SetPropertyString(18, MapDatum)
    End Sub

    ''' <summary>
    ''' Returns "" when the image has no map datum tag.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Function ReadMapDatum() As String
        '   GpsMapDatum
        ReadMapDatum = Me.GetPropertyString(18)
    End Function

    <System.Runtime.InteropServices.ComVisible(True)> _
    Function ReadXDateTime( _
    ByVal filepath As String, _
    Optional ByVal dateTimeId As String = "Org" _
    ) As String

        '----retourne une date/heure encodée dans le fichier exif
        '    dateTimeId à choisir parmi
        '    "Org", "Mdf", "Gen", "Dig" ou "Gps"
        '    si omis par défaut alors "Org"
        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim iD As Integer
        Dim Lgn As String
        Dim PI As Imaging.PropertyItem = Nothing
        Dim Str As String = ""
        Lgn = ""

        ' The file uses Option Compare Text, so these Case labels match without regard to case
        ' and the default "Org" selects "org". The same holds for every string "=" and "<>" in
        ' this file, including the N/S/E/W tests and the NMEA checksum comparison.
        Select Case dateTimeId
            Case "org"
                '   20 chars "yyyy:MM:dd HH:mm:ss"
                '   TAG 36867
                iD = 36867
            Case "mdf", "gen"
                '   TAG number   306
                iD = 306
            Case "dig"
                '   TAG number   36868
                iD = 36868
            Case "gps"
                Open(filepath)
                Str = ReadGpsDateAndTimeStamp(Lgn)
                Close()
                Return Str
        End Select

        '   ouvrir l'image 
        Open(filepath)

        ' Open reuses the image only when filepath is the open path, and Close below always
        ' releases it. Calling this on the open image therefore discards its unsaved tag
        ' changes. GetImgDirArray calls this once per file.
        Try
            PI = _imgTmp.GetPropertyItem(iD)
            ' The value is cut to 19 chars, "yyyy:MM:dd HH:mm:ss", which also drops the
            ' trailing NUL. The replacements below widen one-digit fields: "2009:06:04 0:0:12"
            ' becomes "2009:06:04 00:00:12". A missing tag gives Util._DateTimeNull.
            Str = Trim(Replace(ENC.GetString(PI.Value), "  ", " "))
            Str = Trim(Mid(Str, 1, 19))
        Catch
            Str = Util._DateTimeNull
        End Try

        '   fermer l'image
        Close()

        '   remplacer 04:0: par 04:00:
        Str = Replace(Str, ":0:", ":00:")
        '   remplacer 0: par 00:
        Str = Replace(Str, " 0:", " 00:")
        ReadXDateTime = Str

    End Function

    <System.Runtime.InteropServices.ComVisible(True)> _
    Function WriteXDateTime(ByVal filepath As String, ByVal DTStrValue As String, Optional ByVal dateTimeId As String = "Org") As Boolean

        Dim iD As Integer = 0

        '   ouvrir l'image 
        Open(filepath)
        Select Case dateTimeId
            Case "org"
                '   20 chars "yyyy:MM:dd HH:mm:ss"
                '   TAG 36867
                iD = 36867
            Case "mdf", "gen"
                '   TAG number   306
                iD = 306
            Case "dig"
                '   TAG number   36868
                iD = 36868
            Case "gps"
                WriteXDateTime = Me.WriteGpsDateAndTimeStamp(DTStrValue)
                GoTo Suite
        End Select
        ' The tag changes only in memory; nothing here writes the file. It reaches disk when
        ' Write is later called on the same path, because Open then reuses this image and
        ' Write ends with Save. The "gps" id writes the GPS time stamp instead and skips this
        ' line.
        SetPropertyString(iD, DTStrValue)
        WriteXDateTime = True

Suite:
    End Function


    <System.Runtime.InteropServices.ComVisible(True)> _
    Function GetMessage(ByVal _filepath As String, Optional ByVal msgTyp As String = "Exif") As String
        Dim wAuthor As String
        Dim wComment As String
        Dim wKeyWrds As String
        Dim Lgn As String = ""
        Dim wSubject As String
        Dim wTitle As String = ""

        wComment = ""
        wAuthor = ""
        wKeyWrds = ""
        wSubject = ""

        '   ouvrir l'image 
        Open(_filepath)

        ' The parameter _filepath hides the field of the same name, so here it is the caller's
        ' path. msgTyp is matched without regard to case.
        Select Case msgTyp
            Case "Exif"
                Lgn = Me.ReadAllTagsExif(_filepath)
            Case "Gps"
                Lgn = Me.ReadGpsMsg(_filepath)
            Case "Win", "Xp", "WinXP"
                Me.ReadXPProperty(_filepath, wTitle, wComment, wAuthor, wKeyWrds, wSubject)
                ' Mf pads each label with tabs so the values line up in a column.
                Lgn = _
                Mf("Titre Photo") & wTitle & Chr(13) & Chr(10) & _
                Mf("Sujet") & wSubject & Chr(13) & Chr(10) & _
                Mf("Auteur") & wAuthor & Chr(13) & Chr(10) & _
                Mf("MotsClés") & wKeyWrds & Chr(13) & Chr(10) & _
                Mf("Commentaires") & wComment
        End Select

        Return Lgn

    End Function

    '-------fonctions écriture----------------------

    <System.Runtime.InteropServices.ComVisible(True)> _
    Function Write( _
    ByRef filepath As String, _
    ByRef Lon As Double, ByRef Lat As Double, ByRef Alt As Double, _
    ByRef GDth As String, _
    Optional ByRef XDth As String = "", _
    Optional ByRef WCrdFmt As String = "D0M0S2", _
    Optional ByVal CrdTyp As String = "11111") As Boolean

        '   à initialiser 
        Write = False
        '   ouvrir l'image 
        Open(filepath)
        ' A True result from WriteGpsCoord means every requested tag was written, and only
        ' then does Save replace the file. With the default CrdTyp "11111" the original date
        ' XDth is also written, so it must pass Util.VerfStrDateTime or nothing is written.
        Write = Me.WriteGpsCoord(Lon, Lat, Alt, GDth, XDth, WCrdFmt, CrdTyp, True)
        If Write = True Then
            Save()
        End If

    End Function

    ''' <summary>
    ''' Matches each top-level .jpg of RepImgPath with the track file by capture time, shows a
    ''' confirmation dialog, then writes interpolated position, altitude and GPS time into each
    ''' matched image. Returns True when the dialog was confirmed and every image was written.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Function BatchWrite(ByRef FileListPath As String, ByRef RepImgPath As String, _
    Optional ByVal CrdFmt As String = "D0M4S0", _
    Optional ByVal VerifyForm As Boolean = True) As Boolean

        Dim DtWhTp As String
        Dim tfa As Form
        Dim StrRd As System.IO.StreamReader = Nothing
        Dim FormeBatchUsable As Boolean
        Dim lgn As String = ""
        Dim j As Integer = 0
        FormeBatchUsable = False
        Dim nbs As Integer
        Dim ChkArrayOK As Boolean = False
        DtWhTp = ""
        BatchWrite = False

        '   ouverture du fichier coordonnées (pour vérifier le format des données)
        StrRd = My.Computer.FileSystem.OpenTextFileReader(FileListPath)
        '   lecture des premières lignes
        '   format des données normé commençant par "$"
        j = 0
        Do While StrRd.EndOfStream = False
            j = j + 1
            lgn = StrRd.ReadLine
            If Mid(lgn, 1, 1) = "$" Then
                FormeBatchUsable = True
                Exit Do
            End If
            FormeBatchUsable = False
            If j > 5 Then Exit Do
        Loop
        StrRd.Close()
        StrRd = Nothing

        ChkArrayOK = PrepBatchWriteArray(FileListPath, RepImgPath, nbs)

        '   si valable alors demander confirmation à l'utilisateur
        If VerifyForm And ChkArrayOK Then
            ' Images are written only when VerifyForm is True and the arrays were built. With
            ' VerifyForm False the match list is built and dumped to text files, but no image
            ' is written. The shared _OkBatch flag must be True after the dialog closes.
            tfa = New frmAEcrire
            tfa.ShowDialog()
            If _OkBatch = True Then
                BatchWrite = True
                For nc As Integer = 0 To UBound(_WriteArray)
                    ' Each line comes from MergeLgnImgCrd as "name ; lon ; lat ; alt ; date ;
                    ' image time ; track time ; folder" and is split on the same " ; "
                    ' separator, so a path containing " ; " shifts the columns. The GPS stamp
                    ' is the image date plus the track time, both local, shifted back to UTC.
                    ' "11110" writes position, altitude and GPS stamp and leaves the original
                    ' date alone.
                    Dim Cols() As String = Split(_WriteArray(nc), " ; ")
                    DtWhTp = Cols(4) & " " & Cols(6)
                    If Util.VerfStrDateTime(DtWhTp, False) Then DtWhTp = Util.AddDateStr(DtWhTp, -_TlocMoinsUtc)
                    ChkArrayOK = Write(Cols(7) & IO.Path.DirectorySeparatorChar & Cols(0), _
                    CDbl(Cols(1)), _
                    CDbl(Cols(2)), _
                    CDbl(Cols(3)), _
                    DtWhTp, , CrdFmt, "11110")
                    If ChkArrayOK = False Then BatchWrite = False
                Next
            End If
        End If

        '   libérer la mémoire des tableaux
        _ImgDirArray = Nothing
        ' The arrays are released after every batch, whatever the outcome, so the next batch
        ' starts from fresh scans.
        _CoordArray = Nothing
        _WriteArray = Nothing

    End Function


    ''' <summary>
    ''' Can be called with nothing open, since every step sits in the Try and errors are
    ''' ignored. Tag changes not yet saved are lost.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Sub Close()
        '----libérer les ressources du fichier si ouvert----
        Try
            If _imgTmp IsNot Nothing Then
                _imgTmp.Dispose() '   ferme _imgTmp
                _imgTmp = Nothing
            End If
            If System.IO.File.Exists(_fileTemp) Then
                System.IO.File.Delete(_fileTemp) '    efface le fichier temp
            End If
        Catch
        End Try
    End Sub
#End Region

#Region "carac de la class"
    '---------------- EXIF Gps Header ---------------
    ' address   data                type       Count  Value
    ' 0000      Version             BYTE       4      2.2.0.0
    ' 0001      GPSLatitudeRef      ASCII      2      "N" or "S"
    ' 0002      GPSLatitude         RATIONAL   3      degrees, minutes, seconds
    ' 0003      GPSLongitudeRef     ASCII      2      "E" or "W"
    ' 0004      GPSLongitude        RATIONAL   3      degrees, minutes, seconds
    ' 0005      GPSAltitudeRef      BYTE       1      0 (au dessus du niveau de la mer) or 1 (en dessous)
    ' 0006      GPSAltitude         RATIONAL   1      meters
    ' 0007      GPSTimeStamp        RATIONAL   3      hour, minute, second (UTC)
    ' 0018      GPSMapDatum         ASCII      variable
    '---------------- End of EXIF Gps Header ----------------

    Private _exifVersionID As String = ""
    Private _gpsVersionID As String = ""
    ' fichier temporaire copie de l'original pour déjouer les verrouillages du fichier
    Private _filepath As String = "" ' conserve le chemin/nom du fichier en cours d'ouverture, si "" alors aucun fichier en cours
    Private _fileTemp As String = "" ' conserve le chemin du fichier temporaire, si "" alors aucun fichier en cours
    ' objet image en cours de traitement
    Private _imgTmp As System.Drawing.Image = Nothing
    '   décalage horaire local - UTC en heures
    Private _TlocMoinsUtc As Double

    '   tag de stockage des coordonnées UTM (270 = ImageDescription)
    Private _UTMTagID As Integer = 270

    Friend Shared _CrdExif() As TCrdExif
    '   tableaux utilisés par l'écriture batch
    Private _ImgDirArray() As String = Nothing
    Private _CoordArray() As String = Nothing
    Friend Shared _OkBatch As Boolean = False
    Friend Shared _WriteArray() As String = Nothing
#End Region

#Region "procedures non visibles par COM"
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ImgIsOpen() As Boolean

        '   si une image est déjà ouverte alors retourne True sinon False
        If _imgTmp Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    '-----fonctions de traitement de chaines nmea gps
    ' $GPRMC,103919.000,A,4644.2539,N,00459.5199,E,1.97,18.89,280812,,,A*53
    '   1  heure UTC hhmmss.sss
    '   2  A = donnée valide, V = donnée non valide
    '   3,4  latitude ddmm.mmmm, N/S
    '   5,6  longitude dddmm.mmmm, E/W
    '   7  vitesse sol en noeuds
    '   8  cap vrai en degrés
    '   9  date ddmmyy
    ' $GPGGA,162531,4714.40120,N,07851.87834,W,1,07,1.3,91.6,M,-32.9,M,,0000*
    '   1  heure UTC
    '   2,3  latitude, N/S
    '   4,5  longitude, E/W
    '   9,10 altitude, unité M
#End Region

#Region "lecture lattitude-longitude pts en°,mn,sec"

    ''' <summary>
    ''' T is ddmm.mmmm: two degree digits, then minutes. The value is built in minutes and
    ''' divided by 60, with south negative. Example: "4644.2539", "N" gives (46*60 + 44.2539)/60
    ''' = 46.737565.
    ''' </summary>
    Private Function LatNmea(ByVal T As String, ByVal U As String) As Double
        Dim W As Double

        W = CDbl(Left(T, 2)) * 60
        ' CDbl parses with the current culture, and the dot is turned into a comma first.
        ' These parses, and every Replace(".", ",") before CDbl in this file, expect a culture
        ' whose decimal separator is a comma.
        W = W + CDbl(Replace((Mid(T, 3, Len(T) - 2)), ".", ","))
        If U = "N" Then W = W Else W = -W '   hémisphère sud négatif
        LatNmea = W / 60
    End Function
#End Region

#Region "lecture date-heure pts en utc"

    ''' <summary>
    ''' T is dddmm.mmmm, with three degree digits; west is negative. Example: "00459.5199", "E"
    ''' gives (4*60 + 59.5199)/60 = 4.991998.
    ''' </summary>
    Private Function LonNmea(ByVal T As String, ByVal U As String) As Double
        Dim W As Double

        W = CDbl(Left(T, 3)) * 60
        W = W + CDbl(Replace((Mid(T, 4, Len(T) - 3)), ".", ","))
        If U = "E" Then W = W Else W = -W '   ouest négatif
        LonNmea = W / 60

    End Function

    ''' <summary>
    ''' hhmmss.sss becomes hh:mm:ss and the fraction of a second is dropped: "103919.000" gives
    ''' "10:39:19".
    ''' </summary>
    Private Function HreNmea(ByVal T As String) As String
        HreNmea = Mid(T, 1, 2) & ":" & Mid(T, 3, 2) & ":" & Mid(T, 5, 2)
    End Function

    ''' <summary>
    ''' ddmmyy becomes yyyy:MM:dd so dates sort as strings: "280812" gives "2012:08:28".
    ''' </summary>
    Private Function DatNmea(ByVal T As String) As String
        Dim U As String = ""
        U = Mid(T, 5, 2) & ":" & Mid(T, 3, 2) & ":" & Mid(T, 1, 2)
        '   les années de 1940 à 2039
        If CInt(Mid(T, 5, 2)) < 40 Then
            DatNmea = "20" & U
        Else
            DatNmea = "19" & U
        End If
    End Function

    Private Function AltNmea(ByVal T As String, ByVal U As String) As Double
        Dim W As Double

        If U = "M" Then W = 1 Else W = -1
        W = W * CDbl(Replace(T, ".", ","))
        AltNmea = W
    End Function
#End Region

#Region "batch functions of coord class"

    ''' <summary>
    ''' Builds _WriteArray with one line per image whose date falls within the track. The image
    ''' list, the coordinate list and the result also go to three text files in the application
    ''' folder, replaced on each run.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function PrepBatchWriteArray( _
    ByRef ListCrdPath As String, _
    ByRef RepImgPath As String, ByVal nb As Integer) As Boolean

        '   charge le tableau write avec les données croisées
        '   des tableaux images et coordonnées
        Dim OkChk As Boolean
        Dim ImgPath As String
        Dim ImgDirPath As String
        Dim WriteLgn As String
        Dim CoordPath As String
        Dim LgnImg As String
        Dim nbw As Integer
        Dim NCh As Integer
        Dim RC As Integer
        Dim Ni As Integer = 0
        nbw = 0
        NCh = 0
        RC = 0
        WriteLgn = ""

        ImgPath = Application.StartupPath & "\CoordToWrite.txt"
        CoordPath = Application.StartupPath & "\SeeCoordList.txt"
        ImgDirPath = Application.StartupPath & "\SeeImagList.txt"
        LgnImg = ""
        OkChk = False

        Try
            '   charger le tableau des images à traiter
            _ImgDirArray = GetImgDirArray(RepImgPath)
            Util.SaveStrArrayToFile(_ImgDirArray, ImgDirPath)
            '   charger le tableau des coordonnées
            Select Case Right(ListCrdPath, 3)
                Case "pts"
                    _CoordArray = GetPtsLCoordArray(ListCrdPath)
                    Util.SaveStrArrayToFile(_CoordArray, CoordPath)
                Case "nme", "mea"
                    _CoordArray = GetNmeaLCoordArray(ListCrdPath)
                    Util.SaveStrArrayToFile(_CoordArray, CoordPath)
            End Select
            '   lecture des deux tableaux en parallèle
            Do
                ' NCh stays 0, so each image's search starts again at the first track point;
                ' both arrays are sorted by date.
                LgnImg = _ImgDirArray(Ni)
                WriteLgn = DetectCrdToWrite(LgnImg, NCh, RC, OkChk)
                ' OkChk is the error flag set by DetectCrdToWrite. Only lines flagged without
                ' error are kept, and the array grows one slot at a time.
                If OkChk = False Then
                    If nbw = 0 Then
                        ReDim _WriteArray(nbw)
                    Else
                        ReDim Preserve _WriteArray(nbw)
                    End If
                    _WriteArray(nbw) = WriteLgn
                    nbw = nbw + 1
                End If
                Ni = Ni + 1
            Loop Until Ni > UBound(_ImgDirArray)

        Catch ex As Exception
        End Try
        ' An empty folder, an unreadable list or no matching date all arrive here with
        ' _WriteArray Nothing, because errors in the loop above are swallowed.
        If _WriteArray Is Nothing Then
            MsgBox("Aucune correspondance de Dates n'a été trouvée" & vbCrLf _
            & "Pas d'écriture, la fonction Batch avorte !", MsgBoxStyle.Critical)
            PrepBatchWriteArray = False
        Else
            Util.SaveStrArrayToFile(_WriteArray, ImgPath)
            PrepBatchWriteArray = True
        End If
        nb = nbw
    End Function

    ''' <summary>
    ''' DthrUtc is "yyyy:MM:dd;HH:mm:ss". The time is turned into seconds, shifted by Deca hours
    ''' and rebuilt. Example: "2012:08:28;10:39:19" with Deca 2 gives 38359 + 7200 = 45559 s,
    ''' i.e. "2012:08:28;12:39:19". A shift past midnight, either way, moves the date too, month
    ''' and year included.
    ''' </summary>
    Private Function fDtHrLoc(ByVal Deca As Double, ByVal DthrUtc As String) As String
        Dim Hre As Double
        Dim S As Double
        Dim H As Double
        Dim J As Integer
        Dim Min As Double
        Dim M As Double
        Dim Sec As Double

        Dim QdHr As String = Mid(DthrUtc, 1, 8)
        '--------------écrire la date + l'horaire local----

        If QdHr = "" Then
            fDtHrLoc = ""
        Else
            ' A valid date-time is shifted as a whole, so past midnight the date moves too.
            If Util.VerfStrDateTime(Replace(DthrUtc, ";", " "), False) Then
                Return Replace(Util.AddDateStr(Replace(DthrUtc, ";", " "), Deca), " ", ";")
            End If
            J = CInt(Mid(DthrUtc, 9, 2))
            H = (CDbl(Mid(DthrUtc, 12, 2)) * 3600) + (CDbl(Mid(DthrUtc, 15, 2)) * 60) + CDbl(Mid(DthrUtc, 18, 2))
            S = H + (Deca * 3600)
            Hre = Int(S / 3600)
            M = S - Hre * 3600
            Min = Int(M / 60)
            Sec = Int(M - Min * 60)
            fDtHrLoc = QdHr & Right("00" & J, 2) & ";" & _
            Right("00" & Hre, 2) & ":" & _
            Right("00" & Min, 2) & ":" & _
            Right("00" & Sec, 2)
        End If

    End Function

    ''' <summary>
    ''' Returns the track point's time shifted to local time as "yyyy:MM:dd HH:mm:ss", or ""
    ''' when it does not validate; LgnCrd receives the whole line. A Pt outside _CoordArray
    ''' throws, and DetectCrdToWrite catches it.
    ''' </summary>
    Public Function GetDatCrd(ByVal Pt As Integer, ByRef LgnCrd As String) As String
        '   retourne la date d'une ligne du tableau coordonnées globales
        Dim StrDt As String
        Dim VfrD As Boolean = False
        '   date-heure locale / décalage horaire demandé
        LgnCrd = _CoordArray(Pt)
        StrDt = fDtHrLoc(_TlocMoinsUtc, Left(LgnCrd, 19))
        StrDt = Replace(StrDt, ";", " ")
        VfrD = Util.VerfStrDateTime(StrDt, True)
        If StrDt = Util._DateTimeNull Or VfrD = False Then
            '   erreur de date et/ou heure dans la ligne du tableau
            StrDt = ""
        End If
        GetDatCrd = StrDt

    End Function


    ''' <summary>
    ''' Both sides are compared in local time: the image date is the camera's original date, and
    ''' each track time is shifted by _TlocMoinsUtc in GetDatCrd. The walk goes forward from pT1
    ''' through the sorted track, keeps the last point earlier than the image in LgnCrd1, and
    ''' stops at an exact match or at the first later point. Points whose date does not validate
    ''' are stepped over in the current direction.
    ''' </summary>
    Private Function DetectCrdToWrite( _
    ByVal lgnImg As String, ByVal pT1 As Integer, ByRef pT2 As Integer, _
    ByRef errImg As Boolean) As String
        'retourne une ligne prête à écrire dans une image
        'avec les lignes de coordonnées encadrant la date de l'image
        Dim Retour As Boolean = True
        Dim nPas As Integer
        Dim DtReff As Date
        Dim DtStImg As Date
        Dim DtImmm As Date
        Dim DtStImgCrd As Date
        Dim StrDtRf As String
        Dim LgnCrd1 As String
        Dim LgnCrd2 As String
        Dim StrDtIm As String
        Dim ValOK As Boolean = False
        StrDtIm = ""
        Dim nDeb As Integer
        StrDtRf = ""
        LgnCrd1 = ""
        LgnCrd2 = ""
        Dim StrDtCrd As String = ""
        DtReff = Nothing
        nDeb = pT1
        DtStImg = Nothing
        DtImmm = Nothing
        nPas = 1
        errImg = False
        DtStImgCrd = Nothing

        Dim StrDt As String = (Replace(Left(lgnImg, 19), ";", " "))
        ValOK = Util.VerfStrDateTime(StrDt, True)

        If StrDt = Util._DateTimeNull Or ValOK = False Then
            StrDt = ""
            DetectCrdToWrite = ""
            errImg = True
            Exit Function
        End If

        DtStImgCrd = Util.DTfromExifDT(StrDt)
        '   parcourir tout le tableau à la recherche de l'intervalle 
        nDeb = pT1
        Do
            Try
                StrDtCrd = GetDatCrd(nDeb, StrDtRf)
                ValOK = Util.VerfStrDateTime(StrDtCrd, True)
                If StrDtCrd = Util._DateTimeNull Or ValOK = False Then
                    StrDtCrd = ""
                    DtReff = Nothing
                    nDeb = nDeb + nPas
                    ValOK = False
                End If
                If ValOK = True Then
                    DtReff = Util.DTfromExifDT(StrDtCrd)

                    '   coordonnée antérieure à l'image, continuer la recherche
                    If DtReff < DtStImgCrd Then
                        DtStImg = DtReff
                        LgnCrd1 = StrDtRf
                        nPas = 1
                        nDeb = nDeb + nPas
                        Retour = True
                        '   la date de l'image coïncide avec une coordonnée
                    ElseIf DtStImgCrd = DtReff Then
                        pT1 = nDeb
                        pT2 = nDeb
                        LgnCrd1 = StrDtRf
                        LgnCrd2 = StrDtRf
                        DtStImg = DtReff
                        DtImmm = DtReff
                        StrDtIm = MergeLgnImgCrd(lgnImg, DtStImgCrd, LgnCrd1, LgnCrd2, DtStImg, DtImmm)
                        Retour = False
                    ElseIf DtReff > DtStImgCrd Then
                        '   coordonnée postérieure trouvée
                        If DtStImg = Nothing Then
                            nPas = -1
                            nDeb = nDeb + nPas
                            ValOK = False
                        End If
                        If ValOK = True Then
                            pT2 = nDeb
                            LgnCrd2 = StrDtRf
                            DtImmm = DtReff
                            StrDtIm = MergeLgnImgCrd(lgnImg, DtStImgCrd, LgnCrd1, LgnCrd2, DtStImg, DtImmm)
                            Retour = False
                        End If
                    End If
                End If
                If nDeb = -1 Then
                    Retour = False
                    errImg = True '   détection de l'intervalle dans le tableau impossible
                    ValOK = False
                    StrDtIm = ""
                End If
            Catch ex As Exception
                ' An image later than the last track point runs the index past the end of
                ' _CoordArray. The resulting exception lands here, shows its message and flags
                ' the image.
                MsgBox(ex.Message)
                DetectCrdToWrite = ""
                errImg = True '   erreur de lecture des tableaux
                Exit Function
            End Try

        Loop While Retour = True
        ' Every exit without a merged line flags the image.
        If StrDtIm = "" Then errImg = True
        DetectCrdToWrite = StrDtIm

    End Function


    ''' <summary>
    ''' LgnImg is "date;time;path" from GetImgDirArray; the track lines are
    ''' "date;time;lon;lat;alt".
    ''' </summary>
    Private Function MergeLgnImgCrd( _
    ByVal LgnImg As String, _
    ByVal DtImg As Date, _
    ByVal LgnCrd1 As String, ByVal LgnCrd2 As String, _
    ByVal DtCrd1 As Date, ByVal DtCrd2 As Date) As String
        '   si l'image coïncide avec une coordonnée alors extraire la ligne de coordonnées
        '   sinon calculer la position interpolée
        '   renvoie : nom ; longitude ; latitude ; altitude ; date ; heure image ; heure coordonnée ; répertoire
        Dim Alt1 As Double
        Dim Alt2 As Double
        Dim OaCrd1 As Double
        Dim OaCrd2 As Double
        Dim OaImg As Double
        Dim RepImgPath As String
        Dim Ratio As Double
        Dim Lat1 As Double
        Dim Lat2 As Double
        Dim Lgn As String = Nothing
        Dim LgnOut As String = ""
        Dim Lon1 As Double
        Dim Lon2 As Double
        Dim NomImg As String
        Dim StrAlt As String
        Dim DatImg As String
        Dim HreCrd As String = ""
        DatImg = Nothing
        Dim HreImg As String = Nothing
        RepImgPath = ""

        ' Each line gets one more empty field, so the Split below yields a trailing element
        ' even for a line that ends right after its last value.
        LgnCrd1 = LgnCrd1 & "; "
        LgnCrd2 = LgnCrd2 & "; "
        LgnImg = LgnImg & "; "

        Dim StrLat As String
        Dim StrLon As String
        Dim Col() As String
        Dim Zon() As String = Split(LgnImg, ";")
        NomImg = My.Computer.FileSystem.GetName(Zon(2))
        DatImg = Zon(0)
        HreImg = Zon(1)
        RepImgPath = My.Computer.FileSystem.GetParentPath(Zon(2))
        Dim OaIntrp As Double
        ' Equal dates copy the matching track line. The Else branch never divides by zero,
        ' because there the two dates differ.
        If DtCrd1 = DtCrd2 Then
            '   conserver les coordonnées de la ligne qui coïncide avec l'image
            Lgn = LgnCrd1
            Col = Split(Lgn, ";")
            HreCrd = Util.AddDateStr(DatImg & " " & Col(1), _TlocMoinsUtc)
            HreCrd = Right(HreCrd, 8)
            StrLon = fnz(Col(2), 6)
            StrLat = fnz(Col(3), 6)
            StrAlt = fnz(Col(4), 2)
        Else
            '   interpolation linéaire entre les deux lignes de coordonnées
            OaCrd1 = DtCrd1.ToOADate
            OaCrd2 = DtCrd2.ToOADate
            OaImg = DtImg.ToOADate
            Col = Nothing
            Col = Split(LgnCrd1, ";")
            Lon1 = CDbl(Replace(Col(2), ".", ","))
            Lat1 = CDbl(Replace(Col(3), ".", ","))
            Alt1 = CDbl(Replace(Col(4), ".", ","))
            Col = Nothing
            Col = Split(LgnCrd2, ";")
            Lon2 = CDbl(Replace(Col(2), ".", ","))
            Lat2 = CDbl(Replace(Col(3), ".", ","))
            Alt2 = CDbl(Replace(Col(4), ".", ","))
            ' Linear interpolation on OLE date numbers. Example: with points at 10:00:00 and
            ' 10:00:10 and the image at 10:00:04, Ratio is 0.4, so a longitude going from 4.0
            ' to 4.1 gives 4.04. Values keep full CStr precision, unlike the fnz-trimmed
            ' values of the equal-date branch.
            Ratio = (OaImg - OaCrd1) / (OaCrd2 - OaCrd1)
            StrLon = CStr(Lon1 + (Lon2 - Lon1) * Ratio)
            StrLat = CStr(Lat1 + (Lat2 - Lat1) * Ratio)
            StrAlt = CStr(Alt1 + (Alt2 - Alt1) * Ratio)
            ' OaIntrp works out to OaImg, so HreCrd in this branch is the image's own time, up
            ' to rounding.
            OaIntrp = OaCrd1 + (OaCrd2 - OaCrd1) * Ratio
            HreCrd = Format(Date.FromOADate(OaIntrp), "HH:mm:ss")
        End If
        ' Fields are joined with " ; ", the separator BatchWrite splits on.
        LgnOut = NomImg & " ; " & StrLon & " ; " & StrLat & " ; " & StrAlt & " ; " & _
        DatImg & " ; " & HreImg & " ; " & HreCrd & " ; " & RepImgPath
        MergeLgnImgCrd = LgnOut

    End Function

    ''' <summary>
    ''' Truncates to n decimals rather than rounding, and always uses a comma: "4.99199833" with
    ''' n 6 gives "4,991998", and "12" with n 2 gives "12,00".
    ''' </summary>
    Private Function fnz(ByVal S As String, Optional ByVal n As Integer = 6) As String
        '   formate un nombre avec n décimales
        S = Replace(S, ".", ",")
        If InStr(S, ",") = 0 Then S = S & ","
        S = S & "0000000000"
        Dim PosVirg As Integer = InStr(S, ",")
        fnz = Left(S, PosVirg + n)
    End Function


#End Region

#Region "lecture-scan fichier GPS"

    ''' <summary>
    ''' Only sentences whose checksum matches are used. RMC gives date, latitude and longitude;
    ''' GGA gives latitude, longitude and altitude. Nothing is stored until each type has been
    ''' seen once. After that, every valid RMC or GGA stores a point from the latest date, time,
    ''' position and altitude, as "yyyy:MM:dd;HH:mm:ss;lon;lat;alt"; one of the same second
    ''' replaces it.
    ''' </summary>
    Private Function GetNmeaLCoordArray(ByVal FileListPath As String) As String()
        '   balayer tout le fichier à la recherche des lignes de coordonnées

        Dim DoAlth As Double
        Dim Dat As String
        Dim DtHr1 As String
        Dim StrRd1 As System.IO.StreamReader
        Dim Hre As String
        Dim DoLath As Double
        Dim lgn As String
        Dim DoLoth As Double
        Dim ToutArray() As String = Nothing
        lgn = ""
        Dim OkNmeaT As Boolean
        Dim OkNmeaS As Boolean
        Dim L As Integer
        Dim DtHr0 As String
        Dim SgArr() As String = Nothing
        DoLoth = 0
        DoLath = 0
        DoAlth = 0
        Hre = ""
        Dat = ""
        DtHr1 = ""
        DtHr0 = ""
        OkNmeaS = False
        OkNmeaT = False
        L = 0
        StrRd1 = Nothing
        '   ouverture fichier en lecture lignes par lignes
        StrRd1 = My.Computer.FileSystem.OpenTextFileReader(FileListPath)
        ' A sentence that fails to parse, such as one sent before a fix with empty position
        ' fields, is skipped and the scan goes on.
        Do While StrRd1.EndOfStream = False
            Try

                SgArr = Nothing
                '   lecture ligne par ligne
                lgn = StrRd1.ReadLine
                '   vérifier la trame nmea et son checksum
                If IsValid(lgn) = True Then
                    If Mid(lgn, 1, 1) = "$" And Mid(lgn, 4, 3) = "RMC" Then
                        '   traitement des données de la ligne RMC
                        SgArr = Split(lgn, ",")
                        Hre = HreNmea(SgArr(1))
                        DoLath = LatNmea(SgArr(3), SgArr(4))
                        DoLoth = LonNmea(SgArr(5), SgArr(6))
                        Dat = DatNmea(SgArr(9))
                        OkNmeaS = True
                    End If
                    If Mid(lgn, 1, 1) = "$" And Mid(lgn, 4, 3) = "GGA" Then
                        '   traitement des données de la ligne GGA
                        SgArr = Split(lgn, ",")
                        Hre = HreNmea(SgArr(1))
                        DoLath = LatNmea(SgArr(2), SgArr(3))
                        DoLoth = LonNmea(SgArr(4), SgArr(5))
                        DoAlth = AltNmea(SgArr(9), SgArr(10))
                        OkNmeaT = True
                    End If
                End If
                '   traitement des données (RMC+GGA) et enregistrement dans le tableau
                If OkNmeaT = True And OkNmeaS = True AndAlso SgArr IsNot Nothing Then
                    If L = 0 Then
                        ReDim ToutArray(0)
                    Else
                        ReDim Preserve ToutArray(L)
                    End If
                    DtHr1 = Dat & ";" & Hre
                    If DtHr1 <> DtHr0 Then
                        L = L + 1
                        DtHr0 = DtHr1
                    End If
                    ' A sentence of the same second updates its point, so a GGA that follows
                    ' the RMC gives the point its own altitude.
                    ToutArray(L - 1) = DtHr1 & ";" & CStr(DoLoth) & ";" & CStr(DoLath) & ";" & CStr(DoAlth)
                End If
            Catch
            End Try
        Loop

        Try
            StrRd1.Close()
        Catch
        End Try

        StrRd1 = Nothing

        ' The fixed-width "yyyy:MM:dd;HH:mm:ss" prefix makes the string sort chronological.
        If Not ToutArray Is Nothing Then Array.Sort(ToutArray)
        GetNmeaLCoordArray = ToutArray

    End Function


    ''' <summary>
    ''' Input fields are separated by tabs or ";": two coordinates in fields 1 and 2, altitude
    ''' in 3, the date as d/m/y or d:m:y in 4, and the time as h:m:s in 5. Output lines start
    ''' "yyyy:MM:dd;HH:mm:ss;lon;lat;alt", followed by the remaining input fields.
    ''' </summary>
    Private Function GetPtsLCoordArray(ByVal FileListPath As String) As String()

        Dim StrD As String
        Dim SgArr2() As String
        Dim StrRd1 As System.IO.StreamReader
        Dim SgArr3() As String
        Dim StrH As String
        Dim lgnIn As String
        Dim Lng1 As Integer
        Dim ToutArray() As String
        Dim SgArr() As String = Nothing
        SgArr2 = Nothing
        SgArr3 = Nothing
        ToutArray = Nothing
        Lng1 = 0
        StrH = ""
        StrD = ""
        StrRd1 = Nothing

        Try
            StrRd1 = My.Computer.FileSystem.OpenTextFileReader(FileListPath)

            Do While StrRd1.EndOfStream = False
                lgnIn = Replace(StrRd1.ReadLine, vbTab, ";")
                SgArr = Split(lgnIn, ";")
                '   il faut tester la syntaxe du champs heure et date
                SgArr(4) = Replace(SgArr(4), "/", ":")
                SgArr2 = Split(SgArr(4), ":")
                ' Two-digit years above 50 go to the 1900s and the others to the 2000s.
                ' Example: "4/8/12" and "9:5:3" give "2012:08:04" and "09:05:03".
                If CInt(SgArr2(2)) > 50 Then
                    StrD = "19" & SgArr2(2) & ":" '   année
                Else
                    StrD = "20" & SgArr2(2) & ":" '   année
                End If
                StrD = StrD & Right("00" & SgArr2(1), 2) & ":" '   mois
                StrD = StrD & Right("00" & SgArr2(0), 2)       '   jour
                SgArr3 = Split(SgArr(5), ":")
                StrH = Right("00" & SgArr3(0), 2) & ":"
                StrH = StrH & Right("00" & SgArr3(1), 2) & ":"
                StrH = StrH & Right("00" & SgArr3(2), 2)
                '   longitude
                Dim Sg2 As String
                Dim Sg1 As String
                Dim Sg0 As String = SgArr(1)
                Sg1 = SgArr(2)
                '   inversion si le tableau mélange longitude et latitude
                If CDbl(Replace(Sg0, ".", ",")) > 10 Then
                    Sg0 = SgArr(2)
                    Sg1 = SgArr(1)
                End If

                Sg2 = SgArr(3)
                SgArr(0) = StrD
                SgArr(1) = StrH
                SgArr(2) = Sg0
                SgArr(3) = Sg1
                SgArr(4) = Sg2
                If ToutArray Is Nothing Then
                    ReDim ToutArray(0)
                    Lng1 = 0
                Else
                    Lng1 = Lng1 + 1
                    ReDim Preserve ToutArray(Lng1)
                End If
                ToutArray(Lng1) = Join(SgArr, ";")
            Loop
        Catch ex As Exception
            ' Any line that fails to parse, a header line included, discards the whole array.
            MsgBox(ex.Message)
            ToutArray = Nothing
        End Try
        Try
            StrRd1.Close()
        Catch
        End Try

        StrRd1 = Nothing

        If Not ToutArray Is Nothing Then Array.Sort(ToutArray)

        GetPtsLCoordArray = ToutArray

    End Function
#End Region

#Region "lecture des coordonnées exif en degrés décimaux dans une image"

    ''' <summary>
    ''' Converts the tags to signed decimal values, with south and west negative and altitude
    ''' negative when its reference is "1". Example: 46°, 44', 15.23" gives (46*3600 + 44*60 +
    ''' 15.23)/3600 = 46.737564. A missing position tag leaves 0. Each read also adds one line
    ''' to Gpsmsg.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadGpsCrdAndDat( _
    ByRef lon As Double, ByRef lat As Double, ByRef alt As Double, _
    ByRef Gdth As String, ByRef Xdth As String, _
    ByRef fmtLu As String, _
    Optional ByRef Gpsmsg As String = "") As Boolean

        Dim X As String
        Dim lgn2 As String
        Dim sngcTmp As Sng3Coord
        sngcTmp = Nothing
        X = "" ' ligne en cours
        lgn2 = Nothing

        Try
            Xdth = GetDateTimeOrg(X)
            Gpsmsg = ""

            '   version Exif et Gps
            _exifVersionID = Me.ReadExifVersion()
            ' These reads add default version tags to the in-memory image when they are
            ' absent.
            _gpsVersionID = ReadGpsVersion(X)
            Gpsmsg = Gpsmsg & X

            lgn2 = ReadMapDatum()
            X = Mf("GpsMapDatum") & lgn2 & Chr(13) & Chr(10)
            Gpsmsg = Gpsmsg & X

            Gdth = ReadGpsDateAndTimeStamp(X)
            Gpsmsg = Gpsmsg & X

            sngcTmp.Lat = ReadLatitudeAndFmt(X, fmtLu)
            lat = (sngcTmp.Lat.Deg * 3600 + sngcTmp.Lat.Min * 60 + sngcTmp.Lat.Sec) / 3600
            If sngcTmp.Lat.Ref = "S" Then lat = -lat
            Gpsmsg = Gpsmsg & X

            sngcTmp.Lon = ReadLongitude(X)
            lon = (sngcTmp.Lon.Deg * 3600 + sngcTmp.Lon.Min * 60 + sngcTmp.Lon.Sec) / 3600
            If sngcTmp.Lon.Ref = "W" Then lon = -lon
            Gpsmsg = Gpsmsg & X

            sngcTmp.Alt = ReadAltitude(X)
            alt = sngcTmp.Alt.Deg
            If sngcTmp.Alt.Ref = "1" Then alt = -alt
            Gpsmsg = Gpsmsg & X
            ' ASCII tags end in a NUL, which is removed from the message text.
            Gpsmsg = Replace(Gpsmsg, Chr(0), "")
            ReadGpsCrdAndDat = True
        Catch ex As Exception
            sngcTmp = Nothing
            MsgBox(ex.Message)
            ReadGpsCrdAndDat = False
        End Try

    End Function


    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadGpsMsg(ByVal imgpath As String) As String
        '   création du message des données gps de l'image

        Dim Alt As Double
        Dim fmtLu As String
        Dim Gdt As String = ""
        Dim X As String
        Dim Lat As Double
        Dim Lon As Double
        Dim Xdt As String = ""
        fmtLu = ""
        X = ""

        ' A different path closes the open image first, which discards its unsaved changes.
        If imgpath <> _filepath Then Close()
        If ImgIsOpen() = False Then Open(imgpath)

        ReadGpsCrdAndDat(Lon, Lat, Alt, Gdt, Xdt, fmtLu, X)

        ReadGpsMsg = X

    End Function
#End Region

#Region "create an exif gps version ID"

    ''' <summary>
    ''' System.Drawing offers no public way to create a PropertyItem, so an existing item serves
    ''' as a template and every field is overwritten; the image needs at least one property
    ''' item. GpsVers must be "d.d.d.d" with single digits, and chars 1, 3, 5 and 7 become the
    ''' four bytes.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub CreGpsVersion(Optional ByVal GpsVers As String = "2.2.0.0")
        '   créer une version GPSversion de base   tag   "2.2.0.0"
        Dim PI As PropertyItem
        Dim PIList As PropertyItem() = _imgTmp.PropertyItems
        PI = PIList(0)
        PI.Value = New Byte(3) {}
        '   valoriser le tag gpsversion id (addr 0, type 1, longueur 4)
        PI.Value(0) = CByte(Mid(GpsVers, 1, 1))
        PI.Value(1) = CByte(Mid(GpsVers, 3, 1))
        PI.Value(2) = CByte(Mid(GpsVers, 5, 1))
        PI.Value(3) = CByte(Mid(GpsVers, 7, 1))
        PI.Id = 0 '  addr
        PI.Len = 4  ' Count
        PI.Type = ExifDataTypes.UnsignedByte
        '   écrire en mémoire la modif de l'image
        _imgTmp.SetPropertyItem(PI)
        PIList = Nothing
        PI = Nothing

    End Sub

    ''' <summary>
    ''' Always writes "0220" as four bytes. The Catch returns False when the image has no
    ''' property item to use as a template.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function CreExifVersion(ByVal v As String) As Boolean

        Dim PIList As PropertyItem() = _imgTmp.PropertyItems
        Try
            '----gerer erreur si tentative d'écrire sans avoir lu----
            Dim PI As PropertyItem = PIList(0)
            Dim binT As Byte() = System.Text.Encoding.Default.GetBytes("0220")
            PI.Id = 36864   '  addr ExifVersion
            PI.Len = binT.Length
            PI.Value = binT
            PI.Type = ExifDataTypes.UnsignedByte
            _imgTmp.SetPropertyItem(PI)
            CreExifVersion = True
        Catch
            CreExifVersion = False
        End Try
        PIList = Nothing

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function SgnToCar( _
    ByVal lon As Double, ByVal lat As Double, ByVal alt As Double, ByVal forcedFmt As String) As USng3Coord
        '   convertit les coordonnées signées en valeur absolue et lettre de référence
        Dim ReturnVal As USng3Coord

        ' Zero falls into the Else branches, so a zero value is written with "S", "W" or "1".
        If lat > 0 Then
            ReturnVal.ValLat = lat
            ReturnVal.CarLat = "N"
        Else
            ReturnVal.ValLat = -lat
            ReturnVal.CarLat = "S"
        End If
        '   signe longitude et lettre ouest-est
        If lon > 0 Then
            ReturnVal.ValLon = lon
            ReturnVal.CarLon = "E"
        Else
            ReturnVal.ValLon = -lon
            ReturnVal.CarLon = "W"
        End If
        '   signe altitude "0" ou "1" en code Exif
        If alt > 0 Then
            ReturnVal.ValAlt = alt
            ReturnVal.CarAlt = "0"
        Else
            ReturnVal.ValAlt = -alt
            ReturnVal.CarAlt = "1"
        End If

        '   format des valeurs des coordonnées
        ReturnVal.CrdFmt = EtabFmtWrite(Trim(forcedFmt))

        Return ReturnVal

    End Function

#End Region

#Region "écriture des coordonnées en degrés décimaux dans une image"

    ''' <summary>
    ''' Needs an open image. The text tag _UTMTagID is rebuilt: old "Easting=" and "Northing="
    ''' lines and blank lines are removed, the new lines go first, and other lines keep their
    ''' order. A zero value writes no line, so 0, 0 only removes the UTM lines. The tag is
    ''' rewritten only when its text changes, and only in memory.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)> _
    Public Sub writeUtm_E_N(ByVal Easting As Double, ByVal Northing As Double)
        Dim ENC As System.Text.Encoding
        Dim N As Integer
        Dim LgnUTM As String
        Dim PI As Imaging.PropertyItem
        Dim UTMTag As Integer
        Dim LgnAutres As String
        Dim UTMCoord() As String = Nothing
        LgnUTM = ""
        N = 0
        LgnAutres = ""
        ENC = System.Text.Encoding.Default
        PI = Nothing
        Dim TagTxt As String = ""
        UTMTag = _UTMTagID

        Try
            PI = _imgTmp.GetPropertyItem(UTMTag)
            TagTxt = Trim(Replace(New String(ENC.GetChars(PI.Value, 0, PI.Len)), Chr(0), ""))
        Catch
        End Try

        '   conserver les lignes du tag autres que "Easting=" et "Northing="
        If TagTxt <> "" Then
            UTMCoord = Split(TagTxt, Chr(13) & Chr(10))
            For N = 0 To UBound(UTMCoord)
                If Trim(UTMCoord(N)) <> "" Then
                    '   elim ligne vide
                    If InStr(UTMCoord(N), "Easting=") > 0 Or InStr(UTMCoord(N), "Northing=") > 0 Then
                        '   elim lignes UTM précédentes
                    Else
                        LgnAutres = LgnAutres & UTMCoord(N) & Chr(13) & Chr(10)
                    End If
                End If
            Next
            '   elim ligne vide éventuelle finale
            If Right(LgnAutres, 2) = Chr(13) & Chr(10) Then
                LgnAutres = Left(LgnAutres, Len(LgnAutres) - 2)
            End If
        End If

        ' Format uses the current culture's decimal separator.
        If Easting <> 0 Then LgnUTM = "Easting=" & Format(Easting, "#########.##") & " m" & Chr(13) & Chr(10)
        If Northing <> 0 Then LgnUTM = LgnUTM & "Northing=" & Format(Northing, "#########.##") & " m"
        If LgnUTM <> "" Then LgnAutres = LgnUTM & Chr(13) & Chr(10) & LgnAutres
        If LgnAutres <> TagTxt Then SetPropertyString(UTMTag, LgnAutres)

    End Sub

    ''' <summary>
    ''' CrdTyp is five one-char flags, in this order: longitude, latitude, altitude, GPS
    ''' date-time, original date. With WithMsg True, a date that fails Util.VerfStrDateTime
    ''' stops the whole write and returns False. With WithMsg False, only that date's flag is
    ''' cleared.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function WriteGpsCoord( _
    ByRef lon As Double, ByRef lat As Double, ByRef alt As Double, _
    ByRef gDth As String, ByRef xDth As String, ByRef wCrdfmt As String, _
    Optional ByRef CrdTyp As String = "11110", _
    Optional ByVal WithMsg As Boolean = True) As Boolean

        '   écrire les coordonnées géographiques en degré décimal
        '   CrdTyp : 1-lon, 2-lat, 3-alt, 4-date gps, 5-date originale

        Dim UtmEst As Double
        Dim UtmNord As Double
        Dim FmtOK As Boolean
        Dim oWsng3c As Rat3Coord = IniRatCoord()
        FmtOK = False
        UtmEst = 0
        UtmNord = 0

        '   vérifier le format des coordonnées
        FmtOK = Util.VerfFmtCoord(wCrdfmt)
        If FmtOK = False Then wCrdfmt = Util._DftFmtCoord
        '   position 4 : date gps
        If Mid(CrdTyp, 4, 1) = "1" Then
            ' A 10-char date "yyyy:MM:dd" gets Util._StrTimeNull appended before it is
            ' validated.
            If Len(gDth) = 10 Then gDth = gDth & " " & Util._StrTimeNull
            If Util.VerfStrDateTime(gDth, WithMsg) = False Then
                If WithMsg = True Then
                    '   rien a écrire
                    GoTo Suite
                Else
                    '   abandonner l'écriture de cette donnée uniquement
                    CrdTyp = Mid(CrdTyp, 1, 3) & "0" & Mid(CrdTyp, 5, 1)
                End If
            End If
        End If

        If Mid(CrdTyp, 5, 1) = "1" Then
            If Util.VerfStrDateTime(xDth, WithMsg) = False Then
                If WithMsg = True Then
                    GoTo Suite
                Else
                    '   abandonner l'écriture de cette donnée uniquement
                    CrdTyp = Mid(CrdTyp, 1, 4) & "0"
                End If
            End If
        End If

        Dim WrU3c As USng3Coord
        Try
            '   convertir les coordonnées signées en valeur + lettre
            WrU3c = SgnToCar(lon, lat, alt, wCrdfmt)
            ' Returns False without writing anything when the source file has gone since Open.
            If System.IO.File.Exists(_filepath) = False Then GoTo Suite
            If _imgTmp Is Nothing Then Open(_filepath)

            '-----------longitude
            If Mid(CrdTyp, 1, 1) = "1" Then
                oWsng3c = ConvertSngToRat("Longitude", WrU3c.CarLon, WrU3c.ValLon, WrU3c.CrdFmt)
                WriteRatCoord("Longitude", _imgTmp, oWsng3c)
            End If

            '----------latitude
            If Mid(CrdTyp, 2, 1) = "1" Then
                oWsng3c = ConvertSngToRat("Latitude", WrU3c.CarLat, WrU3c.ValLat, WrU3c.CrdFmt)
                WriteRatCoord("Latitude", _imgTmp, oWsng3c)
            End If

            '   calcul et écriture des coordonnées UTM
            ' The UTM lines are rewritten on every call, whatever the flags, from lon and lat
            ' as passed; writeUtm_E_N skips zero values.
            frmLLtoUTM.LL_To_UTM(lon, lat, UtmEst, UtmNord, -1)
            writeUtm_E_N(UtmEst, UtmNord)

            '----------altitude
            If Mid(CrdTyp, 3, 1) = "1" Then
                oWsng3c = ConvertSngToRat("Altitude", WrU3c.CarAlt, WrU3c.ValAlt, WrU3c.CrdFmt)
                WriteRatCoord("Altitude", _imgTmp, oWsng3c)
            End If

            '-----------date, heure gps
            If Mid(CrdTyp, 4, 1) = "1" Then WriteGpsDateAndTimeStamp(gDth)

            '-----------date, heure originale
            If Mid(CrdTyp, 5, 1) = "1" Then Me.WriteTagStringAzt(36867, xDth)
            WriteGpsCoord = True

        Catch ex As Exception
            WriteGpsCoord = False
        End Try
Suite:
    End Function

    ''' <summary>
    ''' Each digit is the number of digits of the denominator minus one: 1 gives 0, 100 gives 2,
    ''' 10000 gives 4, so 46/1, 442539/10000, 0/1 gives "D0M4S0". A denominator of 0 also gives
    ''' 0, and one that is not a power of ten, such as 60, gives 1.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function GetFmtCoord(ByVal r As Rat3Coord) As String
        '   recherche la puissance de 10 la plus élevée pour chaque dénominateur

        Dim ncrd As String
        Dim Nstr As Integer
        Dim Np As Integer = 0

        Nstr = 0
        '   traiter les degrés
        ncrd = "D"
        Np = r.Deg.Den
        Do While Np >= (10 ^ Nstr)
            Nstr = Nstr + 1
        Loop
        If Nstr < 1 Then Nstr = 1
        ncrd = ncrd & CStr(Nstr - 1)
        '   traiter les minutes
        Nstr = 0
        ncrd = ncrd & "M"
        Np = r.Min.Den
        Do While Np >= (10 ^ Nstr)
            Nstr = Nstr + 1
        Loop
        If Nstr < 1 Then Nstr = 1
        ncrd = ncrd & CStr(Nstr - 1)
        '   traiter les secondes
        Nstr = 0
        ncrd = ncrd & "S"
        Np = r.Sec.Den
        Do While Np >= (10 ^ Nstr)
            Nstr = Nstr + 1
        Loop
        If Nstr < 1 Then Nstr = 1
        ncrd = ncrd & CStr(Nstr - 1)
        GetFmtCoord = ncrd

    End Function


    ''' <summary>
    ''' Each coordinate takes two tags, the reference (1, 3, 5) and the value (2, 4, 6).
    ''' Latitude and longitude references are an ASCII letter plus NUL; altitude is one byte, 0
    ''' or 1, made from "0" or "1". Values are three rationals (24 bytes) for latitude and
    ''' longitude and one rational (8 bytes) for altitude, each written as numerator then
    ''' denominator in 32 bits.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub WriteRatCoord(ByVal typCrd As String, ByRef ImgW As System.Drawing.Image, ByVal r As Rat3Coord)
        '   écriture des coordonnées dans une image

        Dim binT As Byte()
        Dim PI As Imaging.PropertyItem
        Dim PA As Imaging.PropertyItem() = ImgW.PropertyItems

        PI = PA(0)

        Dim typ As ExifTag

        Select Case typCrd
            Case "Latitude"
                typ.Id = 1
                typ.len = 2
                typ.type = ExifDataTypes.AsciiString
            Case "Longitude"
                typ.Id = 3
                typ.len = 2
                typ.type = ExifDataTypes.AsciiString
            Case "Altitude"
                typ.Id = 5
                typ.len = 1
                typ.type = ExifDataTypes.UnsignedByte
        End Select

        '   écriture du code "N S ou E W "
        Try
            PI.Type = typ.type
            PI.Id = typ.Id
            PI.Len = typ.len
            ' écrire la lettre--toujours nul en second byte
            If typCrd = "Altitude" Then
                ' The template's own Value buffer is written in place, so it needs at least
                ' two bytes; otherwise the Catch reports the failure. A failure while writing
                ' the value below is thrown on, so WriteGpsCoord returns False and nothing is
                ' saved.
                PI.Value(0) = CByte(r.Ref)
            Else
                PI.Value(0) = Asc(r.Ref)
                PI.Value(1) = 0
            End If
            ImgW.SetPropertyItem(PI)
        Catch
            MsgBox("Err ecriture Ref " & typCrd)
        End Try
        '   écriture valeur

        Select Case typCrd
            Case "Latitude"
                typ.Id = 2
                typ.len = 24
                typ.type = ExifDataTypes.UnsignedRational
            Case "Longitude"
                typ.Id = 4
                typ.len = 24
                typ.type = ExifDataTypes.UnsignedRational
            Case "Altitude"
                typ.Id = 6
                typ.len = 8
                typ.type = ExifDataTypes.UnsignedRational
        End Select

        ' binT starts with a single byte that TransfByte overwrites, since TransfByte treats a
        ' one-element array as empty.
        binT = New Byte(0) {}

        PI.Type = typ.type
        PI.Id = typ.Id
        PI.Len = typ.len
        binT = TransfByte(binT, CUInt(r.Deg.Num))
        binT = TransfByte(binT, CUInt(r.Deg.Den))
        If typCrd <> "Altitude" Then
            binT = TransfByte(binT, CUInt(r.Min.Num))
            binT = TransfByte(binT, CUInt(r.Min.Den))
            binT = TransfByte(binT, CUInt(r.Sec.Num))
            binT = TransfByte(binT, CUInt(r.Sec.Den))
        End If
        PI.Value = binT
        ImgW.SetPropertyItem(PI)

    End Sub

    ''' <summary>
    ''' Appends the low 4 bytes of v, little-endian unless bigEndian is set; higher bits are
    ''' dropped. An array with UBound 0 counts as empty and its byte is overwritten: New Byte(0)
    ''' then 46 gives {2E, 00, 00, 00}. Taking BitConverter bytes low-first assumes a
    ''' little-endian machine.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function TransfByte(ByVal a() As Byte, ByVal v As Long, Optional ByVal bigEndian As Boolean = False) As Byte()
        '   ajout de 4 octets en fin du tableau a
        Dim Ni As Integer
        Dim Idn As Integer
        Dim N As Integer 'fin tableau
        Dim b(3) As Byte

        N = UBound(a)
        If N = 0 Then N = -1
        ReDim Preserve a(N + 4)
        '   convertir en bytes
        b = BitConverter.GetBytes(v)
        If bigEndian = True Then
            For Ni = 0 To 3
                Idn = 3 - Ni
                a(N + 1 + Ni) = b(Idn)
            Next
        Else
            For Ni = 0 To 3
                a(N + 1 + Ni) = b(Ni)
            Next
        End If
        Return a

    End Function

    ''' <summary>
    ''' Order of steps: any stale TEMP\&lt;name&gt;.bak is deleted, the source is moved there,
    ''' the in-memory image is encoded to a temporary file, and that file is moved to the source
    ''' path. On a failure the .bak is moved back. Between the first and the last move the
    ''' source path holds no file. After a successful save the .bak stays in TEMP until the next
    ''' save of a file with the same name, from any folder.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub Save()

        '   sauvegarde de l'image exif avec ses nouvelles données coordonnées
        Dim myImageCodecInfo As ImageCodecInfo
        Dim myEncoder As System.Drawing.Imaging.Encoder
        Dim myEncoderParameters As New EncoderParameters(1)

        myEncoder = Encoder.Transformation
        myImageCodecInfo = GetEncoderInfo("image/jpeg")

        '   copier l'image en temp
        Dim ImageSauv As String
        Dim ImageTemp As String = My.Computer.FileSystem.GetTempFileName
        ImageSauv = My.Computer.FileSystem.SpecialDirectories.Temp _
        & "\" & My.Computer.FileSystem.GetName(_filepath) & ".bak"
        Dim Ok1 As Boolean = True

        If System.IO.File.Exists(ImageSauv) = True Then
            System.IO.File.Delete(ImageSauv)
        End If
        If System.IO.File.Exists(_filepath) Then
            System.IO.File.Move(_filepath, ImageSauv)
        End If
        Try
            myEncoderParameters.Param(0) = New EncoderParameter(myEncoder, 15L)
            ' The image goes to a new temporary file rather than to _fileTemp. _imgTmp was
            ' loaded from _fileTemp, and GDI+ cannot save an image over the file it was loaded
            ' from.
            _imgTmp.Save(ImageTemp, myImageCodecInfo, myEncoderParameters)
            Ok1 = True
        Catch
            Ok1 = False
        End Try
        If Ok1 = True Then
            '   vérifier que le fichier temp existe
            If System.IO.File.Exists(ImageTemp) = True Then
                System.IO.File.Move(ImageTemp, _filepath)
            Else
                Try
                    Ok1 = False
                    If System.IO.File.Exists(_filepath) = False Then
                        System.IO.File.Move(ImageSauv, _filepath)
                    End If
                Catch
                End Try
            End If
        Else
            Try '   rétablir image au nom original
                Ok1 = False
                If System.IO.File.Exists(_filepath) = False Then
                    System.IO.File.Move(ImageSauv, _filepath)
                End If
            Catch
            End Try
        End If
        If Ok1 = False Then
            MsgBox("Il y a une erreur d'écriture." & Chr(13) & Chr(10) & "Vérifiez l'image et les valeurs à écrire.", MsgBoxStyle.Critical, My.Computer.FileSystem.GetName(_filepath))
        End If
    End Sub

#End Region

#Region "lecture de propriétés EXIF"

    ''' <summary>
    ''' Labels under 6 chars get two tabs, 6 to 12 chars are padded with spaces to 13 plus one
    ''' tab, and longer ones get one tab. Example: "Sujet" becomes "Sujet" and two tabs.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function Mf(ByVal Str As String) As String
        '   calibrer message
        If Len(Str) < 6 Then
            Mf = Str & Chr(9) & Chr(9)
        Else
            If Len(Str) < 13 Then Str = Mid(Str & "          ", 1, 13)
            Mf = Str & Chr(9)
        End If
    End Function


    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadAllTagsExif(ByVal imgpath As String) As String
        Dim NbH As Long
        Dim NbL As Long
        Dim ti() As String
        Dim Msg2 As String
        Dim Msg4 As String
        Dim Msg As String
        Dim PI As Imaging.PropertyItem
        Dim iD As Integer
        Dim workStr As String = ""
        Msg = ""
        PI = Nothing
        Msg2 = ""
        Dim Blanc As String = " "
        Msg4 = ""

        If imgpath <> _filepath Then Close()
        If ImgIsOpen() = False Then Open(imgpath)
        Msg = Mf("Nom de l'Image") & My.Computer.FileSystem.GetName(_filepath) & Chr(13) & Chr(10)

        '   version Exif 
        _exifVersionID = Me.ReadExifVersion(Msg2)
        Msg = Msg & Msg2

        '   version Gps
        _gpsVersionID = Me.ReadGpsVersion(Msg2)
        Msg = Msg & Msg2

        '----largeur et hauteur
        Try
            iD = 40962
            PI = _imgTmp.GetPropertyItem(iD)
            ' Image size tags may be stored on 2 or 4 bytes, chosen by Len; any other length
            ' leaves 0.
            Select Case PI.Len
                Case 4
                    NbL = BitConverter.ToInt32(PI.Value, 0)
                Case 2
                    NbL = BitConverter.ToInt16(PI.Value, 0)
                Case Else
            End Select
        Catch
        End Try
        Msg = Msg & Mf("Largeur image") & NbL & Chr(13) & Chr(10)

        Try
            iD = 40963
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case PI.Len
                Case 4
                    NbH = BitConverter.ToInt32(PI.Value, 0)
                Case 2
                    NbH = BitConverter.ToInt16(PI.Value, 0)
                Case Else
            End Select
        Catch
        End Try
        Msg = Msg & Mf("Hauteur Image") & NbH & Chr(13) & Chr(10)

        '----TAG DATAS
        Msg = Msg & Mf("Resolution XY ") & ReadResolutionX & ", " & ReadResolutionY & " ppp" & Chr(13) & Chr(10)

        ' This tag may hold several lines, since writeUtm_E_N puts the UTM lines here by
        ' default. Up to three lines are shown, each cut by Lim50ppp.
        workStr = GetPropertyString(270) & " " '   ce tag contient le titre, la description et éventuellement un commentaire
        ti = Split(workStr, Chr(13) & Chr(10))
        If UBound(ti) > 0 Then
            Msg = Msg & Lim50ppp(Mf("Titre, Description") & ti(0) & Chr(13) & Chr(10))
            If Trim(ti(1)) <> "" Then Msg = Msg & Lim50ppp(Mf("") & ti(1) & Chr(13) & Chr(10))
            If UBound(ti) > 1 AndAlso Trim(ti(2)) <> "" Then Msg = Msg & Lim50ppp(Mf("") & ti(2) & Chr(13) & Chr(10))
        Else
            Msg = Msg & Lim50ppp(Mf("") & ti(0) & Chr(13) & Chr(10))
        End If


        workStr = GetPropertyString(271)
        If workStr <> Blanc Then
            Msg = Msg & Lim50ppp(Mf("Fabricant") & workStr & Chr(13) & Chr(10))
        End If

        workStr = GetPropertyString(272)
        If workStr <> Blanc Then
            Msg = Msg & Lim50ppp(Mf("Modèle Appareil") & workStr & Chr(13) & Chr(10))
        End If

        workStr = GetPropertyString(305)
        If workStr <> Blanc Then
            Msg = Msg & Lim50ppp(Mf("Logiciel") & workStr & Chr(13) & Chr(10))
        End If

        '   orientation
        iD = 274
        workStr = ""
        Try
            iD = 274
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case BitConverter.ToInt16(PI.Value, 0)
                Case 1
                    workStr = "Normale"
                Case 2
                    workStr = "Flip horizontal"
                Case 3
                    workStr = "Rotation 180"
                Case 4
                    workStr = "Flip vertical"
                Case 5
                    workStr = "Transpose"
                Case 6
                    workStr = "Rotation 90"
                Case 7
                    workStr = "Transverse"
                Case 8
                    workStr = "Rotation 270"
                Case Else
                    workStr = "Inconnu"
            End Select
        Catch
        End Try

        Msg = Msg & Mf("Orientation") & workStr & Chr(13) & Chr(10)


        GetDateTimeOrg(Msg4)
        Msg = Msg & Msg4

        GetDateTimeMdf(Msg4)
        Msg = Msg & Msg4

        GetDateTimeDig(Msg4)
        Msg = Msg & Msg4

        Try
            iD = 33434
            PI = _imgTmp.GetPropertyItem(iD)
            Msg = Msg & Mf("Vitesse d'ouvert.") & ((BitConverter.ToInt32(PI.Value, 0)) / (BitConverter.ToInt32(PI.Value, 4))).ToString("0.000sec") & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 33437
            PI = _imgTmp.GetPropertyItem(iD)
            Msg = Msg & Mf("Ouv. Diaphragme") & "f/" & ((BitConverter.ToInt32(PI.Value, 0)) / (BitConverter.ToInt32(PI.Value, 4))).ToString("0") & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 34855
            PI = _imgTmp.GetPropertyItem(iD)
            Msg = Msg & Mf("Equivalent ISO") & BitConverter.ToInt16(PI.Value, 0).ToString & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 34850
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case BitConverter.ToInt16(PI.Value, 0)
                Case 1
                    workStr = "Controle manuel"
                Case 2
                    workStr = "Programme Normal"
                Case 3
                    workStr = "Priorité aperture"
                Case 4
                    workStr = "Priorité shutter"
                Case 5
                    workStr = "Programme création (Lent)"
                Case 6
                    workStr = "Program action (haute-rapidité)"
                Case 7
                    workStr = "Mode portrait"
                Case 8
                    workStr = "Mode Paysage"
                Case Else
                    workStr = "Inconnu"
            End Select
            Msg = Msg & Mf("Programme") & workStr & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 37380
            PI = _imgTmp.GetPropertyItem(iD)
            Msg = Msg & Mf("Temps d'exposition") & ((BitConverter.ToInt32(PI.Value, 0)) / (BitConverter.ToInt32(PI.Value, 4))).ToString("0.00") & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 37383
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case BitConverter.ToInt16(PI.Value, 0)
                Case 1
                    workStr = "Moyenne"
                Case 2
                    workStr = "Moyenne centrée"
                Case 3
                    workStr = "spot"
                Case 4
                    workStr = "Multi-spot"
                Case 5
                    workStr = "Matricielle"
                Case 6
                    workStr = "Partielle"
                Case Else
                    workStr = "Inconnue"
            End Select
            Msg = Msg & Mf("Méthode Mesure") & workStr & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 37384
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case BitConverter.ToInt16(PI.Value, 0)
                Case 1
                    workStr = "Lumière du jour"
                Case 2
                    workStr = "Fluorescent"
                Case 3
                    workStr = "Tungsten"
                Case 10
                    workStr = "Flash"
                Case 17
                    workStr = "Lum. standard A"
                Case 18
                    workStr = "Lum. standard B"
                Case 19
                    workStr = "Lum.  Standard C"
                Case 20
                    workStr = "D55"
                Case 21
                    workStr = "D65"
                Case 22
                    workStr = "D75"
                Case Else
                    workStr = "Inconnu"
            End Select
            Msg = Msg & Mf("Mode d'Eclairage") & workStr & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 37385
            PI = _imgTmp.GetPropertyItem(iD)
            Select Case BitConverter.ToInt16(PI.Value, 0)
                Case 1
                    workStr = "Eclair"
                Case 5
                    workStr = "Eclair, retour non detecté"
                Case 7
                    workStr = "Eclair, retour detecté"
                Case Else
                    workStr = "Pas de flash"
            End Select
            Msg = Msg & Mf("Type de Flash") & workStr & Chr(13) & Chr(10)
        Catch
        End Try

        Try
            iD = 37386
            PI = _imgTmp.GetPropertyItem(iD)
            Msg = Msg & Mf("Longueur focale") & ((BitConverter.ToInt32(PI.Value, 0)) / (BitConverter.ToInt32(PI.Value, 4))).ToString("0.0mm") & Chr(13) & Chr(10)
        Catch
        End Try

        Msg2 = Mf("Nom de l'Artiste") & ReadArtist
        Msg = Msg & Msg2

        '   enlever char null
        Msg = Replace(Msg, Chr(0), "")
        '   pas d'info exif détectée
        If Msg = "" Then Msg = "Pas d'information EXIF pour cette image"
        '   renvoyer message
        Return Msg

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub LoadPictImg(ByVal filename As String, ByVal Pict As System.Windows.Forms.PictureBox, ByRef TmpImg As System.Drawing.Image)
        '   charge une image à la taille d'une picturebox en gardant le ratio largeur / hauteur

        Dim GraphTemp As System.Drawing.Graphics
        Dim Ytemp As Single
        Dim imgSetting As System.Drawing.Image = New System.Drawing.Bitmap(filename)
        GraphTemp = Nothing

        Try
            TmpImg.Dispose()
            TmpImg = Nothing
        Catch
        End Try

        TmpImg = New System.Drawing.Bitmap(Pict.Width, Pict.Height)
        GraphTemp = System.Drawing.Graphics.FromImage(TmpImg)
        Dim Xtemp As Single = (Pict.Height / imgSetting.Height) * (imgSetting.Width)
        If Xtemp > Pict.Width Then
            '   sur-largeur donc on cadre sur X maxi, on abaisse donc en hauteur 
            Xtemp = Pict.Width
            Ytemp = (Pict.Width / imgSetting.Width) * (imgSetting.Height)
        Else
            Ytemp = Pict.Height
        End If
        '   centrer l'image
        Dim Xini As Single = (Pict.Width / 2) - (Xtemp / 2)
        Dim Yini As Single = (Pict.Height / 2) - (Ytemp / 2)
        GraphTemp.DrawImage(imgSetting, Xini, Yini, Xtemp, Ytemp)
        Pict.Image = TmpImg
        GraphTemp.Dispose()
        GraphTemp = Nothing
        imgSetting.Dispose()
        imgSetting = Nothing

    End Sub


    ''' <summary>
    ''' XOR of every char between "$" and "*": "$AB*" gives 0x41 xor 0x42 = "03". Every "$" is
    ''' skipped, not only the first. A char above 255 makes Convert.ToByte throw.
    ''' </summary>
    Private Function GetChecksum(ByVal sentence As String) As String
        ' Calcule la somme de contrôle d'une trame NMEA
        Dim CHK As Integer
        Dim c As Char
        For Each c In sentence
            Select Case c
                Case "$"c
                    '   ignore la première "$"
                    Continue For
                Case "*"c
                    Exit For
            End Select
            ' Starting from 0, this branch gives the same value as the XOR below.
            If CHK = 0 Then
                '   initialise la somme de contrôle
                CHK = Convert.ToByte(c)
            Else
                '   calcule la somme
                CHK = CHK Xor Convert.ToByte(c)
            End If
        Next
        Return CHK.ToString("X2")
    End Function

    ''' <summary>
    ''' The text after "*" must equal the two-digit checksum. A line without "*" compares the
    ''' whole line and fails, as does an empty line, and any chars after the two hex digits also
    ''' make it fail.
    ''' </summary>
    Private Function IsValid(ByVal sentence As String) As Boolean
        'valide la trame NMEA
        Return sentence.Substring(sentence.IndexOf("*") + 1) = GetChecksum(sentence)
    End Function

    ''' <summary>
    ''' The same type and length checks apply to tags 3 and 4. Without tag 4 it returns Nothing:
    ''' zero values and a Nothing Ref, which the caller treats as east.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadLongitude(ByRef lgn As String) As Sng1Coord

        Dim lon As PropertyItem = Nothing
        Dim PAr As PropertyItem() = _imgTmp.PropertyItems

        Try
            Dim TagFound As Boolean
            Dim RatCrd As New Rat3Coord
            Dim ReturnValue As New Sng1Coord
            TagFound = False
            lgn = ""
            TagFound = False
            ReturnValue.Ref = ""

            For Each lon In PAr
                '   rechercher l'identifiant de la référence de longitude
                If lon.Id = 3 Then
                    If lon.Type = ExifDataTypes.AsciiString And lon.Len = 2 Then
                        '   identifiant, type et longueur des données cohérents
                        TagFound = True
                        Exit For
                    Else
                        '   données non cohérentes
                    End If
                End If
            Next
            If TagFound = True Then
                ReturnValue.Ref = CStr(BitConverter.ToChar(lon.Value, 0))
            Else
                ReturnValue.Ref = ""
            End If

            TagFound = False
            For Each lon In PAr
                '   l'adresse correcte 4 (longitude) est recherchée dans les tags
                If lon.Id = 4 Then
                    '   le codage des données est vérifié aussi
                    If lon.Type = ExifDataTypes.UnsignedRational And lon.Len = 24 Then
                        TagFound = True
                        Exit For
                    Else
                    End If
                End If
            Next
            If TagFound = True Then
                ReturnValue.Deg = 0
                ReturnValue.Min = 0
                ReturnValue.Sec = 0

                RatCrd.Deg.Num = CInt(BitConverter.ToUInt32(lon.Value, 0))
                Threading.Thread.Sleep(1)
                RatCrd.Deg.Den = CInt(BitConverter.ToUInt32(lon.Value, 4))
                Threading.Thread.Sleep(1)
                RatCrd.Min.Num = CInt(BitConverter.ToUInt32(lon.Value, 8))
                Threading.Thread.Sleep(1)
                RatCrd.Min.Den = CInt(BitConverter.ToUInt32(lon.Value, 12))
                Threading.Thread.Sleep(1)
                RatCrd.Sec.Num = CInt(BitConverter.ToUInt32(lon.Value, 16))
                Threading.Thread.Sleep(1)
                RatCrd.Sec.Den = CInt(BitConverter.ToUInt32(lon.Value, 20))
                Threading.Thread.Sleep(1)

                lgn = Mf("GpsLongitude") & ReturnValue.Ref & " " & _
                CStr(RatCrd.Deg.Num) & "/" & CStr(RatCrd.Deg.Den) & " - " & _
                CStr(RatCrd.Min.Num) & "/" & CStr(RatCrd.Min.Den) & " - " & _
                CStr(RatCrd.Sec.Num) & "/" & CStr(RatCrd.Sec.Den) & Chr(13) & Chr(10)
                ReturnValue.Deg = CSng(RatCrd.Deg.Num) / CSng(RatCrd.Deg.Den)
                ReturnValue.Min = CSng(RatCrd.Min.Num) / CSng(RatCrd.Min.Den)
                ReturnValue.Sec = CSng(RatCrd.Sec.Num) / CSng(RatCrd.Sec.Den)
                ReadLongitude = ReturnValue
                Exit Try
            End If
            ReadLongitude = Nothing
        Catch
            ReadLongitude = Nothing
        End Try

        lon = Nothing
        PAr = Nothing

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private ReadOnly Property ReadResolutionX() As Double

        Get
            ' Resolution unit 3 is centimetres, and pixels per cm times 2.54 gives pixels per
            ' inch: 118.11 gives 300. A missing tag gives 0 (0/1).
            Dim ret As Double = GetPropertyRational(282).ToDouble

            If GetPropertyInt16(296) = 3 Then ret *= 2.54 ' cm to inches
            Return ret
        End Get

    End Property

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private ReadOnly Property ReadResolutionY() As Double

        Get
            Dim ret As Double = GetPropertyRational(283).ToDouble

            If GetPropertyInt16(296) = 3 Then ret *= 2.54 ' cm to inches
            Return ret
        End Get

    End Property

    ''' <summary>
    ''' The tag holds four ASCII chars; the first is dropped and the others are joined with
    ''' dots: "0220" gives "2.2.0", "0231" gives "2.3.1". When the tag is absent, "0220" is
    ''' written to the in-memory image.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadExifVersion(Optional ByRef lgn As String = "") As String
        'Exif tag 36864 : version Exif
        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim OkCrdCrea As Boolean
        Dim TagFound As Boolean
        Dim PA2 As PropertyItem
        Dim PAr As PropertyItem()
        Dim ExifGpsVerId As String = ""
        TagFound = False
        OkCrdCrea = True
        PAr = _imgTmp.PropertyItems
        PA2 = Nothing

        '   recherche du tag exifVersion
        Try
            For Each PA2 In PAr
                If PA2.Id = 36864 Then
                    TagFound = True
                    Exit For
                End If
            Next
        Catch
        End Try

        If TagFound = True Then
            '   lecture des 4 premiers caractères de la version Exif
            ExifGpsVerId = ENC.GetString(PA2.Value, 0, 4)
        Else
            '   si version absente alors créer le tag exif version dans les propriétés de l'image
            ExifGpsVerId = "0220"  '  valeur par défaut
            OkCrdCrea = CreExifVersion(ExifGpsVerId)
            If OkCrdCrea = False Then
                MsgBox("Fichier sans propriétés" & Chr(13) & Chr(10) & "Impossible de créer le segment Exif", MsgBoxStyle.Critical)
            End If
        End If

        ExifGpsVerId = Mid(ExifGpsVerId, 2, 1) & "." & Mid(ExifGpsVerId, 3, 1) & "." & Mid(ExifGpsVerId, 4, 1)
        lgn = Mf("Version Exif ID") & ExifGpsVerId & Chr(13) & Chr(10)

        Return ExifGpsVerId

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadGpsVersion(Optional ByRef lgn As String = "") As String
        '   lecture du tag GpsVersionID

        Dim TagFound As Boolean
        Dim binry As PropertyItem = Nothing
        Dim PAr As PropertyItem() = _imgTmp.PropertyItems
        Dim GpsVerId As String = ""
        TagFound = False

        '   recherche du tag GpsVersionID (addr 0, type 1, longueur 4)
        For Each binry In PAr
            If binry.Id = 0 Then
                If binry.Type = ExifDataTypes.UnsignedByte And binry.Len = 4 Then
                    TagFound = True
                    Exit For
                End If
            End If
        Next

        If TagFound = True Then
            '   lecture de la version Gps
            GpsVerId = CStr(binry.Value(0)) & "." & CStr(binry.Value(1)) & "." & CStr(binry.Value(2)) & "." & CStr(binry.Value(3))
        Else
            '   si version absente alors créer le tag dans les propriétés de l'image
            GpsVerId = "2.2.0.0"  '  valeur par défaut
            CreGpsVersion(GpsVerId)
        End If

        lgn = Mf("GpsVersionID") & GpsVerId & Chr(13) & Chr(10)

        Return GpsVerId

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property ReadArtist() As String
        '   lecture-écriture du tag nom de l'artiste dans une image

        Get
            Return GetPropertyString(315)
        End Get

        Set(ByVal value As String)
            Try
                SetPropertyString(315, value)
            Catch ex As Exception
            End Try
        End Set

    End Property

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function GetDateTimeOrg(ByRef lgnMsg As String) As String

        'lecture de la date originale d'une photo
        Return GetDateTimeLgn(36867, "Date Originale ", lgnMsg)

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function GetDateTimeMdf(ByRef lgnMsg As String) As String

        'lecture de la date de modif d'une photo
        Return GetDateTimeLgn(306, "Date de Modif.", lgnMsg)

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function GetDateTimeDig(ByRef lgnMsg As String) As String

        'lecture de la date de digitalisation d'une photo
        Return GetDateTimeLgn(36868, "Date Digitalisation", lgnMsg)

    End Function

    ''' <summary>
    ''' Same normalisation as ReadXDateTime, except that a missing tag gives "".
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function GetDateTimeLgn(ByVal pId As Integer, ByVal StrDebLgn As String, ByRef lgnMsg As String) As String
        'lecture d'une des trois propriétés date et heure d'une image
        Dim ReturnStr As String
        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim PI As System.Drawing.Imaging.PropertyItem = Nothing
        ReturnStr = ""

        Try
            PI = _imgTmp.GetPropertyItem(pId)
            ReturnStr = Trim(Replace(ENC.GetString(PI.Value), "  ", " "))
            ReturnStr = Trim(Mid(ReturnStr, 1, 19))
        Catch
            ReturnStr = ""
        End Try
        '   remplacer :0: par :00:
        ReturnStr = Replace(ReturnStr, ":0:", ":00:")
        '   remplacer 0: par 00:
        ReturnStr = Replace(ReturnStr, " 0:", " 00:")
        lgnMsg = Mf(StrDebLgn) & ReturnStr & Chr(13) & Chr(10)

        Return ReturnStr

    End Function

    ''' <summary>
    ''' Tag 1 must be ASCII of length 2 and tag 2 rationals of length 24, or they count as
    ''' absent. Without tag 2 the result is zeros with Ref "" and fmtLu "D0M0S0". fmtLu is left
    ''' unchanged only when an exception occurs.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadLatitudeAndFmt(ByRef lgn As String, ByRef fmtLu As String) As Sng1Coord
        'lecture de la latitude et de sa référence,
        'renvoie aussi le format des valeurs lues

        Dim PA As PropertyItem = Nothing
        Dim PC As PropertyItem() = _imgTmp.PropertyItems

        Try
            Dim TagFound As Boolean
            Dim RatCrd As New Rat3Coord
            Dim ReturnValue As New Sng1Coord
            TagFound = False
            lgn = ""
            TagFound = False
            ReturnValue.Ref = ""

            For Each PA In PC
                '   rechercher l'identifiant de la référence de latitude
                If PA.Id = 1 Then
                    '   identifiant, type et longueur des données cohérents
                    If PA.Type = ExifDataTypes.AsciiString And PA.Len = 2 Then
                        TagFound = True
                        Exit For
                    Else
                        '   données non cohérentes
                    End If
                End If
            Next
            If TagFound = True Then
                ' BitConverter.ToChar reads two bytes as one UTF-16 char. The letter decodes
                ' correctly only because the second byte is the NUL written after it.
                ReturnValue.Ref = CStr(BitConverter.ToChar(PA.Value, 0))
            Else
                ReturnValue.Ref = ""
            End If

            TagFound = False
            For Each PA In PC
                '   l'adresse correcte 2 (latitude) est recherchée dans les tags
                If PA.Id = 2 Then
                    '   le codage des données est vérifié aussi
                    If PA.Type = ExifDataTypes.UnsignedRational And PA.Len = 24 Then
                        TagFound = True
                        Exit For
                    Else
                    End If
                End If
            Next

            If TagFound = True Then
                ReturnValue.Deg = 0
                ReturnValue.Min = 0
                ReturnValue.Sec = 0

                RatCrd.Deg.Num = CInt(BitConverter.ToUInt32(PA.Value, 0))
                Threading.Thread.Sleep(1)
                RatCrd.Deg.Den = CInt(BitConverter.ToUInt32(PA.Value, 4))
                Threading.Thread.Sleep(1)
                RatCrd.Min.Num = CInt(BitConverter.ToUInt32(PA.Value, 8))
                Threading.Thread.Sleep(1)
                RatCrd.Min.Den = CInt(BitConverter.ToUInt32(PA.Value, 12))
                Threading.Thread.Sleep(1)
                RatCrd.Sec.Num = CInt(BitConverter.ToUInt32(PA.Value, 16))
                Threading.Thread.Sleep(1)
                RatCrd.Sec.Den = CInt(BitConverter.ToUInt32(PA.Value, 20))
                Threading.Thread.Sleep(1)

                lgn = Mf("GpsLatitude") & ReturnValue.Ref & " " & _
                CStr(RatCrd.Deg.Num) & " / " & CStr(RatCrd.Deg.Den) & " - " & _
                CStr(RatCrd.Min.Num) & "/" & CStr(RatCrd.Min.Den) & " - " & _
                CStr(RatCrd.Sec.Num) & "/" & CStr(RatCrd.Sec.Den) & _
                Chr(13) & Chr(10)
                ' A zero denominator gives infinity or NaN here, not an exception.
                ReturnValue.Deg = CSng(RatCrd.Deg.Num) / CSng(RatCrd.Deg.Den)
                ReturnValue.Min = CSng(RatCrd.Min.Num) / CSng(RatCrd.Min.Den)
                ReturnValue.Sec = CSng(RatCrd.Sec.Num) / CSng(RatCrd.Sec.Den)
            End If
            ReadLatitudeAndFmt = ReturnValue
            fmtLu = GetFmtCoord(RatCrd)

        Catch
            ReadLatitudeAndFmt = Nothing
        End Try

        PA = Nothing '   libérer l'adresse
        PC = Nothing '   libérer l'adresse

    End Function

    ''' <summary>
    ''' Tag 7 holds hours, minutes and seconds as three rationals, each divided out and
    ''' truncated: 10/1, 39/1, 1925/100 give "10:39:19". Without tag 7 the time is "00:00:00".
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadGpsDateAndTimeStamp(ByRef lgn As String) As String
        '   lecture date et heure gps
        Dim xH As String
        Dim DtGps As String
        Dim ReturnStr As String
        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim PI As System.Drawing.Imaging.PropertyItem = Nothing
        Dim PAR As PropertyItem() = _imgTmp.PropertyItems
        ReturnStr = ""

        Dim hDen As Single
        Dim mDen As Single
        Dim sDen As Single
        Dim HeureGps As Single
        Dim MinGps As Single
        Dim OkGps As Boolean
        Dim SecGps As Single

        Try

            OkGps = False
            DtGps = ""
            '   le minimum est la date
            If Util.VerfStrDat10(DtGps) = False Or DtGps = Util._StrDateNull Then
                '   si pas de date gps alors prendre la date originale
                '   ajustée du décalage horaire local-utc
                Try
                    PI = _imgTmp.GetPropertyItem(36867)
                    xH = ENC.GetString(PI.Value, 0, 19)
                    '   cette date est locale, les données gps sont en utc
                    DtGps = Util.AddDateStr(xH, -_TlocMoinsUtc)
                    DtGps = Left(DtGps, 10)
                Catch
                    DtGps = Util._StrDateNull
                End Try
            End If

            OkGps = False
            '   chercher le tag 7 (GpsTimeStamp, 3 rationnels)
            For Each PI In PAR
                If PI.Id = 7 Then
                    If PI.Type = ExifDataTypes.UnsignedRational And PI.Len = 24 Then
                        OkGps = True
                        Exit For
                    End If
                End If
            Next

            If OkGps = True Then
                HeureGps = 0
                MinGps = 0
                SecGps = 0
                hDen = 1
                mDen = 1
                sDen = 1

                HeureGps = System.BitConverter.ToUInt32(PI.Value, 0)
                Threading.Thread.Sleep(1)
                hDen = System.BitConverter.ToUInt32(PI.Value, 4)
                Threading.Thread.Sleep(1)
                MinGps = System.BitConverter.ToUInt32(PI.Value, 8)
                Threading.Thread.Sleep(1)
                mDen = System.BitConverter.ToUInt32(PI.Value, 12)
                Threading.Thread.Sleep(1)
                SecGps = System.BitConverter.ToUInt32(PI.Value, 16)
                Threading.Thread.Sleep(1)
                sDen = System.BitConverter.ToUInt32(PI.Value, 20)
                Threading.Thread.Sleep(1)
                HeureGps = HeureGps / hDen
                MinGps = MinGps / mDen
                SecGps = SecGps / sDen
            End If

            ReturnStr = Trim(DtGps & " " & Right("00" & Int(HeureGps), 2) & ":" _
            & Right("00" & Int(MinGps), 2) & ":" & Right("00" & Int(SecGps), 2))

            lgn = Mf("GpsDate&Time") & ReturnStr & Chr(13) & Chr(10)

        Catch
            ReturnStr = ""
            lgn = ""
        End Try


        ReadGpsDateAndTimeStamp = ReturnStr
        PI = Nothing '   libérer l'adresse
        PAR = Nothing '   libérer l'adresse

    End Function

    ''' <summary>
    ''' A missing or malformed reference tag 5 counts as "0", above sea level. The metres go
    ''' into Deg; without tag 6 the result is Nothing, i.e. 0 m.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function ReadAltitude(ByRef lgn As String) As Sng1Coord
        '   lecture de l'altitude et de sa référence

        Dim SgnAlt As String
        Dim alt As PropertyItem = Nothing
        Dim PropAref As PropertyItem() = _imgTmp.PropertyItems

        Try
            Dim TagFound As Boolean
            Dim RatCrd As New Rat3Coord
            Dim ReturnValue As New Sng1Coord
            TagFound = False
            lgn = ""
            ReturnValue.Ref = ""

            '   référence d'altitude : tag 5, type 1, longueur 1
            For Each alt In PropAref
                If alt.Id = 5 Then
                    If alt.Type = ExifDataTypes.UnsignedByte And alt.Len = 1 Then
                        TagFound = True
                        Exit For
                    End If
                End If
            Next
            If TagFound = True Then
                ReturnValue.Ref = CStr(alt.Value(0))
                If ReturnValue.Ref = "0" Then SgnAlt = "P" Else SgnAlt = "M"
            Else
                ReturnValue.Ref = "0"
                SgnAlt = "P"
            End If


            TagFound = False
            For Each alt In PropAref
                '   altitude : tag 6, type 5, longueur 8
                If alt.Id = 6 Then
                    If alt.Type = ExifDataTypes.UnsignedRational And alt.Len = 8 Then
                        TagFound = True
                        Exit For
                    End If
                End If
            Next
            If TagFound = True Then
                ReturnValue.Deg = 0
                ReturnValue.Min = 0
                ReturnValue.Sec = 0
                RatCrd.Deg.Num = CInt(BitConverter.ToUInt32(alt.Value, 0))
                RatCrd.Deg.Den = CInt(BitConverter.ToUInt32(alt.Value, 4))
                Threading.Thread.Sleep(1)
                lgn = Mf("GpsAltitude") & SgnAlt & " " & _
                CStr(RatCrd.Deg.Num) & "/" & CStr(RatCrd.Deg.Den) & Chr(13) & Chr(10)
                Threading.Thread.Sleep(1)
                ReturnValue.Deg = CSng(RatCrd.Deg.Num) / CSng(RatCrd.Deg.Den)
                ReadAltitude = ReturnValue
                Exit Try
            End If
            ReadAltitude = Nothing
        Catch
            ReadAltitude = Nothing
        End Try

        alt = Nothing '   libérer l'adresse
        PropAref = Nothing '   libérer l'adresse

    End Function


    ''' <summary>
    ''' Reads whatever image is open; _filepath is used only when none is. Tags that are absent
    ''' stay "...".
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Sub ReadXPProperty(ByRef _filepath As String, ByRef XPTitle As String, ByRef XPComments As String, ByRef XPAuthor As String, ByRef XPKeyWords As String, ByRef XPSubject As String)
        If _imgTmp Is Nothing Then Open(_filepath)

        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim pI As PropertyItem
        Dim PIAddr As UInt16
        Dim listPI As PropertyItem() = _imgTmp.PropertyItems

        pI = Nothing
        XPTitle = "..."
        XPComments = "..."
        XPAuthor = "..."
        XPKeyWords = "..."
        XPSubject = "..."

        '   recherche de la ligne de titre
        PIAddr = 40091
        Try
            pI = _imgTmp.GetPropertyItem(PIAddr)
            ' With a single-byte ANSI code page, decoding and removing NULs turns two-byte
            ' text whose high bytes are zero into its characters; other characters do not come
            ' through.
            XPTitle = Trim(Replace(New String(ENC.GetChars(pI.Value, 0, pI.Len)), Chr(0), ""))
        Catch
        End Try

        '   recherche de la ligne de sujet
        PIAddr = 40095
        Try
            pI = _imgTmp.GetPropertyItem(PIAddr)
            XPSubject = Trim(Replace(New String(ENC.GetChars(pI.Value, 0, pI.Len)), Chr(0), ""))
        Catch
        End Try

        '   recherche de la ligne d'auteur
        PIAddr = 40093
        Try
            pI = _imgTmp.GetPropertyItem(PIAddr)
            XPAuthor = Trim(Replace(New String(ENC.GetChars(pI.Value, 0, pI.Len)), Chr(0), ""))
        Catch
        End Try

        '   recherche des mots clés
        PIAddr = 40094
        Try
            pI = _imgTmp.GetPropertyItem(PIAddr)
            XPKeyWords = Trim(Replace(New String(ENC.GetChars(pI.Value, 0, pI.Len)), Chr(0), ""))
        Catch
        End Try

        '   recherche des commentaires
        PIAddr = 40092
        Try
            pI = _imgTmp.GetPropertyItem(PIAddr)
            XPComments = Trim(Replace(New String(ENC.GetChars(pI.Value, 0, pI.Len)), Chr(0), ""))
        Catch
        End Try

    End Sub

#End Region

#Region "écriture date gps, latitude et propriétés XP"
    ''' <summary>
    ''' Only the time of day goes to tag 7, as three rationals over 1: "2009:06:04 14:05:09"
    ''' gives 14/1, 5/1, 9/1. The parts are read at positions 12, 15 and 18, outside the Try, so
    ''' a malformed string throws to the caller, where WriteGpsCoord's Try returns False.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function WriteGpsDateAndTimeStamp(ByVal SValue As String) As Boolean
        'écriture de l'heure au format gps (tag 7)
        Dim binT() As Byte
        Dim Heures As UInt32
        Dim Minutes As UInt32
        Dim OkW As Boolean = False
        Dim PI As PropertyItem
        Dim PIList As PropertyItem() = _imgTmp.PropertyItems

        PI = PIList(0)
        Dim Secondes As UInt32
        Dim Denominateur As UInt32

        Heures = CUInt(Mid(SValue, 12, 2))
        Minutes = CUInt(Mid(SValue, 15, 2))
        Secondes = CUInt(Mid(SValue, 18, 2))
        Denominateur = 1

        binT = New Byte(0) {}
        Try
            PI.Type = ExifDataTypes.UnsignedRational
            PI.Id = 7  '   addr
            PI.Len = 24
            binT = TransfByte(binT, Heures)
            binT = TransfByte(binT, Denominateur)
            binT = TransfByte(binT, Minutes)
            binT = TransfByte(binT, Denominateur)
            binT = TransfByte(binT, Secondes)
            binT = TransfByte(binT, Denominateur)
            PI.Value = binT
            _imgTmp.SetPropertyItem(PI)
            OkW = True

        Catch
            OkW = False
        End Try

        PIList = Nothing '   libérer l'adresse
        PI = Nothing '   libérer l'adresse
        WriteGpsDateAndTimeStamp = OkW

    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub WriteLatitude(ByRef img As System.Drawing.Image, ByVal ref As String, ByVal lat As Sng1Coord)
        'écriture de la latitude

        Dim j As Integer
        Dim I As Integer
        Dim InitLen As Integer
        Dim PI As PropertyItem
        Dim InitType As Short = -1
        InitLen = -1

        PI = img.GetPropertyItem(36864)
        Try
            '   écriture de la référence
            PI.Type = ExifDataTypes.UnsignedByte
            PI.Len = 2
            PI.Value(0) = Asc(ref)
            PI.Value(1) = 0
            img.SetPropertyItem(PI)
        Catch
        End Try

        For Each PI In img.PropertyItems
            If PI.Id = 0 Then
                InitType = PI.Type
                InitLen = PI.Len
                If InitType = ExifDataTypes.UnsignedByte And InitLen = 4 Then
                    Exit For
                Else
                    img.RemovePropertyItem(0)
                End If
            End If
        Next

        PI.Id = 2
        PI.Len = 24
        PI.Type = ExifDataTypes.UnsignedRational

        For j = 0 To 3
            For I = 0 To 3
                PI.Value(j) = 1
            Next
            For I = 4 To 6
                PI.Value(j * 8 + I) = 0
            Next
            PI.Value(j * 8 + 7) = 1
            img.SetPropertyItem(PI)
        Next

    End Sub

    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Sub WriteXPProperty(ByVal _filepath As String, ByVal XPTitle As String, ByVal XPComments As String, ByVal XPAuteur As String, ByVal XPKeyWords As String, ByVal XPSubject As String)
        'propriétés éditables titre, sujet, auteur, mots-clés, commentaires

        Dim MSGxAuteu As String
        Dim MSGxPcmts As String
        Dim MSGxmotcl As String
        Dim PI As PropertyItem
        Dim PIList As PropertyItem()
        Dim MSGxPsuje As String
        Dim MSGxptitle As String = "XPTitre"
        MSGxPcmts = "XPComments"
        MSGxAuteu = "XPAuteur"
        MSGxmotcl = "XPKeyWords"
        MSGxPsuje = "XPSujet"

        PIList = _imgTmp.PropertyItems
        PI = PIList(0)

        '   titre
        Dim binT As Byte() = System.Text.Encoding.Default.GetBytes(MSGxptitle)
        PI.Id = 40091
        PI.Len = binT.Length
        PI.Value = binT
        PI.Type = ExifDataTypes.UnsignedByte
        _imgTmp.SetPropertyItem(PI)

        '   commentaires
        binT = System.Text.Encoding.Default.GetBytes(MSGxPcmts)
        PI.Id = 40092
        PI.Len = binT.Length
        PI.Value = binT
        PI.Type = ExifDataTypes.UnsignedByte
        _imgTmp.SetPropertyItem(PI)

        '   auteur
        binT = System.Text.Encoding.Default.GetBytes(MSGxAuteu)
        PI.Id = 40093
        PI.Len = binT.Length
        PI.Value = binT
        PI.Type = ExifDataTypes.UnsignedByte
        _imgTmp.SetPropertyItem(PI)

        '   mots clés
        binT = System.Text.Encoding.Default.GetBytes(MSGxmotcl)
        PI.Id = 40094
        PI.Len = binT.Length
        PI.Value = binT
        PI.Type = ExifDataTypes.UnsignedByte
        _imgTmp.SetPropertyItem(PI)

        '   sujet
        binT = System.Text.Encoding.Default.GetBytes(MSGxPsuje)
        PI.Id = 40095
        PI.Len = binT.Length
        PI.Value = binT
        PI.Type = ExifDataTypes.UnsignedByte
        _imgTmp.SetPropertyItem(PI)

    End Sub

#End Region

#Region "utilitaires de lecture-écriture des champs données images exif"

    ''' <summary>
    ''' Lines longer than 50 chars, label padding included, lose their CRLF, are cut to 50 and
    ''' end in " ..." plus CRLF.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Private Function Lim50ppp(ByVal lgn As String) As String
        If Len(lgn) > 50 Then
            lgn = Replace(lgn, Chr(13) & Chr(10), " ")
            lgn = Trim(Mid(lgn, 1, 50)) & " ..." & Chr(13) & Chr(10)
        End If
        Return lgn

    End Function

    Private Function GetTagStrValue(ByVal ImgW As System.Drawing.Image, ByVal tagId As Integer) As String
        'lecture simple d'un tag sur l'image, renvoyé sous forme de chaîne

        Dim ENC As System.Text.Encoding
        Dim PI As PropertyItem = Nothing
        ENC = System.Text.Encoding.Default
        Dim str As String = ""

        Try
            '   lecture des données
            PI = ImgW.GetPropertyItem(tagId)
            '   traitement des données
            str = Trim(Replace(ENC.GetString(PI.Value), Chr(0), ""))
            PI = Nothing '   libérer l'adresse
        Catch
            str = ""
        End Try
        Return str

    End Function

    Private Function GetTagByteValue(ByVal ImgW As System.Drawing.Image, ByVal tagId As Integer) As String
        'lecture simple d'un tag sur image
        'renvoyé sous forme de chaîne hexadécimale
        Dim PI As PropertyItem = Nothing
        Dim binid As String = ""

        Try
            PI = ImgW.GetPropertyItem(tagId)
            binid = Trim(Replace(BitConverter.ToString(PI.Value), Chr(0), " "))
            PI = Nothing '   libérer l'adresse

        Catch
            binid = ""
        End Try
        Return binid

    End Function

    ''' <summary>
    ''' An absent tag, or no image open, returns DefaultValue.
    ''' </summary>
    Private Function GetPropertyInt16(ByVal PID As Integer, Optional ByVal DefaultValue As Short = 0) As Short

        'lit le bloc contenant 2 bytes de la propriété
        If IsPropertyDefined(PID) = True Then
            Return GetInt16(_imgTmp.GetPropertyItem(PID).Value)
        Else
            Return DefaultValue
        End If

    End Function

    ''' <summary>
    ''' Example: {0x2C, 0x01} gives 300.
    ''' </summary>
    Private Function GetInt16(ByVal B As Byte()) As Int16
        '   vérifie d'abord la longueur minimale du tableau B
        If B.Length < 2 Then Throw New ArgumentException("Data too short (2 bytes expected)", "B")
        '   construction des 2 bytes à renvoyer (little endian)
        Return (CShort(B(1)) << 8) Or B(0)
    End Function

    ''' <summary>
    ''' A valid format has "D", "M" and "S" at positions 1, 3 and 5, each followed by 0, 2, 4 or
    ''' 6 decimals. "D0M4S0" writes whole degrees, minutes with 4 decimals and whole seconds.
    ''' Otherwise the format of the image's latitude is used. "D6M0S0" applies only when that
    ''' read throws, since an image without latitude reads as "D0M0S0".
    ''' </summary>
    Private Function EtabFmtWrite(ByVal fmt As String) As String
        '   vérifie le format d'écriture des coordonnées
        Dim retStr As String
        Dim fmtR As String
        Dim reconvFmt As String
        Dim X1 As Boolean
        Dim lgr As String = ""
        X1 = True
        fmtR = ""
        reconvFmt = ""

        lgr = Mid(fmt, 1, 1) & Mid(fmt, 3, 1) & Mid(fmt, 5, 1)
        If lgr <> "DMS" Then X1 = False

        ' vérifier que les nombres de décimales sont parmi "0246"
        If InStr("0246", Mid(fmt, 2, 1)) = 0 Then X1 = False
        If InStr("0246", Mid(fmt, 4, 1)) = 0 Then X1 = False
        If InStr("0246", Mid(fmt, 6, 1)) = 0 Then X1 = False

        If X1 = True Then
            retStr = fmt
        Else
            '   reprendre le format de la latitude de l'image, sinon valeur par défaut
            ReadLatitudeAndFmt(reconvFmt, fmtR)

            If fmtR = "" Then
                retStr = "D6M0S0"
            Else
                retStr = fmtR
            End If
        End If

        Return retStr

    End Function

    ''' <summary>
    ''' Degrees and minutes are truncated to their number of decimals; the seconds left over are
    ''' rounded. Example: 46.75 with "D0M2S0" gives 46/1, then 2700 s left, so 4500/100 minutes,
    ''' then 0/1 seconds. Each leftover is taken from the part that was truncated, so none comes
    ''' out negative.
    ''' </summary>
    Private Function ConvertSngToRat( _
    ByVal typCrd As String, ByVal ref As String, ByVal valIn As Double, _
    ByVal fmtCoord As String) As Rat3Coord
        '----création des coordonnées rationnelles selon le format
        Dim NbDec As Single
        Dim ValDen As Double
        Dim ReturnValue As Rat3Coord = IniRatCoord()

        Dim Reste As Double
        Dim Secondes As Double
        ' stocker le ref
        ReturnValue.Ref = ref

        ' Altitude always uses "D2M0S0", and WriteRatCoord writes only its degree part: 120.5
        ' m becomes 12050/100.
        If typCrd = "Altitude" Then
            fmtCoord = "D2M0S0"
        End If

        '   valeur en secondes de degré
        Secondes = valIn * 3600
        NbDec = CSng(Mid(fmtCoord, 2, 1))
        ReturnValue.Deg.Den = CInt(System.Math.Pow(10, NbDec))
        ValDen = (Secondes / 3600) * ReturnValue.Deg.Den
        ReturnValue.Deg.Num = CInt(Int(ValDen))
        Reste = (ValDen - ReturnValue.Deg.Num) / ReturnValue.Deg.Den * 3600
        Secondes = Reste

        NbDec = CSng(Mid(fmtCoord, 4, 1)) '   nombre de décimales selon choix utilisateur
        ReturnValue.Min.Den = CInt(System.Math.Pow(10, NbDec))
        ValDen = (Secondes / 60) * ReturnValue.Min.Den
        ReturnValue.Min.Num = CInt(Int(ValDen))
        Reste = (ValDen - ReturnValue.Min.Num) / ReturnValue.Min.Den * 60
        Secondes = Reste

        NbDec = CSng(Mid(fmtCoord, 6, 1)) '   nombre de décimales selon choix utilisateur
        ReturnValue.Sec.Den = CInt(System.Math.Pow(10, NbDec))
        ValDen = (Secondes) * ReturnValue.Sec.Den

        ReturnValue.Sec.Num = CInt(ValDen)
        ConvertSngToRat = ReturnValue

    End Function

    ''' <summary>
    ''' Denominators start at 1, so a part that is not set reads as 0 rather than dividing by
    ''' zero.
    ''' </summary>
    Private Function IniRatCoord() As Rat3Coord
        'initialise les valeurs d'une coordonnée rationnelle

        IniRatCoord.Ref = ""
        IniRatCoord.Deg.Num = 0
        IniRatCoord.Min.Num = 0
        IniRatCoord.Sec.Num = 0
        IniRatCoord.Deg.Den = 1
        IniRatCoord.Min.Den = 1
        IniRatCoord.Sec.Den = 1

    End Function


    ''' <summary>
    ''' Lists top-level "*.jpg" files as "yyyy:MM:dd;HH:mm:ss;fullpath", sorted by date.
    ''' ReadXDateTime opens and closes each file, so any image open before the scan is released.
    ''' Files without a valid original date get Util._DateTimeNull.
    ''' </summary>
    Private Function GetImgDirArray(ByVal DirPath As String) As String()

        'lecture des fichiers jpg d'un répertoire et de leur date dans un tableau

        Dim OblDt As String
        Dim wkStr As String
        Dim N As Integer
        Dim ChkTt As Boolean
        Dim ImgDirArray() As String = Nothing
        N = -1
        wkStr = ""
        OblDt = ""
        ChkTt = False

        Try
            For Each wkStr In My.Computer.FileSystem.GetFiles(DirPath, SearchOption.SearchTopLevelOnly, Filtre())
                If N = -1 Then
                    N = 0
                    ReDim ImgDirArray(N)
                Else
                    N = UBound(ImgDirArray) + 1
                    ReDim Preserve ImgDirArray(N)
                End If

                OblDt = ReadXDateTime(wkStr, "Org")
                ChkTt = Util.VerfStrDateTime(OblDt, True)
                If ChkTt = False Then OblDt = Util._DateTimeNull

                ImgDirArray(N) = Replace(OblDt, " ", ";") & ";" & wkStr
            Next

        Catch ex As Exception
            '   arrêt procédure en cas d'erreur
            ImgDirArray = Nothing
        End Try
        ' With no file the array is Nothing, and Array.Sort throws ArgumentNullException to
        ' the caller.
        Array.Sort(ImgDirArray)
        Return ImgDirArray

    End Function

    ''' <summary>
    ''' Bytes come from the ANSI code page with one NUL appended, and Len counts the NUL:
    ''' "WGS-84" is 7 bytes.
    ''' </summary>
    Private Sub SetPropertyString(ByVal PID As Integer, ByVal Value As String)
        '   écrit une chaîne ascii terminée par un zéro

        Dim rawBytes As Byte()
        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default

        '   1 octet = 1 char, ajout zéro de fin
        rawBytes = ENC.GetBytes(Value & Chr(0))
        SetProperty(PID, rawBytes, ExifDataTypes.AsciiString)

    End Sub

    ''' <summary>
    ''' The image's first item is reused as a template, so an image with no property item throws
    ''' here. SetPropertyItem replaces an existing tag with the same Id or adds a new one.
    ''' </summary>
    Private Sub SetProperty(ByVal PID As Integer, ByVal Data As Byte(), ByVal Type As ExifDataTypes)

        Dim PI As PropertyItem = _imgTmp.PropertyItems(0)

        PI.Id = PID
        PI.Value = Data
        PI.Type = Type
        PI.Len = Data.Length
        _imgTmp.SetPropertyItem(PI)
    End Sub


    Private Function Filtre() As String()
        'filtre pour les images jpg
        Dim FiltreImg(0) As String
        FiltreImg(0) = "*.jpg"
        Return FiltreImg
    End Function

#End Region

#Region "lecture des propriétés"
    Private Function GetPropertyString(ByVal PID As Integer, Optional ByVal DefaultValue As String = "") As String

        '   lit le bloc contenant PID et obtient la valeur
        If IsPropertyDefined(PID) = True Then
            Return GetString(_imgTmp.GetPropertyItem(PID).Value)
        Else
            Return DefaultValue
        End If

    End Function

    Private Function GetPropertyRational(ByVal PID As Integer) As Rational

        '   lit le bloc contenant 8 octets (numérateur, dénominateur)
        If IsPropertyDefined(PID) = True Then
            Return GetRational(_imgTmp.GetPropertyItem(PID).Value)
        Else
            Dim NoRat As New Rational
            NoRat.Numerator = 0
            NoRat.Denominator = 1
            Return NoRat
        End If

    End Function

    Private Function GetRational(ByVal B As Byte()) As Rational
        Dim DenB As Byte()
        Dim NumB As Byte()
        Dim Rat As Rational
        Rat = Nothing
        NumB = New Byte(3) {}
        DenB = New Byte(3) {}
        Array.Copy(B, 0, NumB, 0, 4)
        Array.Copy(B, 4, DenB, 0, 4)
        Rat.Denominator = GetInt32(DenB)
        Rat.Numerator = GetInt32(NumB)
        Return Rat
    End Function

    ''' <summary>
    ''' Example: {0x2E, 0, 0, 0} gives 46; a top byte of 0x80 or more gives a negative number.
    ''' </summary>
    Private Function GetInt32(ByVal B As Byte()) As Int32

        '   vérifie d'abord la longueur minimale du tableau B
        If B.Length < 4 Then Throw New ArgumentException("Data too short (4 bytes expected)", "B")
        '   construction des 4 bytes à renvoyer (little endian)
        Return (CInt(B(3)) << 24) Or _
        (CInt(B(2)) << 16) Or _
        (CInt(B(1)) << 8) Or _
        B(0)

    End Function

    ''' <summary>
    ''' ASCII encoding turns any character outside it into "?"; the NUL is counted in Len.
    ''' </summary>
    Private Function WriteTagStringAzt(ByRef tID As UInt16, ByVal SValue As String) As Boolean
        '   écriture d'un tag chaîne ascii
        Dim PI As PropertyItem
        Dim OkW As Boolean = False
        Dim PIList As PropertyItem()

        PIList = _imgTmp.PropertyItems
        PI = PIList(0)

        Dim binT As Byte() = System.Text.Encoding.ASCII.GetBytes(SValue & Chr(0))

        Try
            '   écrire valeur
            PI.Id = tID  '   addr
            PI.Len = binT.Length
            PI.Value = binT
            PI.Type = ExifDataTypes.AsciiString
            _imgTmp.SetPropertyItem(PI)
            OkW = True

        Catch
            OkW = False
        End Try
        PIList = Nothing
        PI = Nothing
        binT = Nothing
    End Function

    Private Function fFileSave() As String
        '  chemin de sauvegarde d'un fichier image pour restauration possible
        Return My.Computer.FileSystem.SpecialDirectories.Temp _
        & "\" & My.Computer.FileSystem.GetName(_filepath) & ".sav"

    End Function

    ''' <summary>
    ''' lCompression is the JPEG Quality parameter, 0 to 100. A failed save shows a message box
    ''' instead of throwing.
    ''' </summary>
    Public Shared Sub SaveJPGWithCompressionSetting(ByVal image As Image, ByVal szFileName As String, ByVal lCompression As Long)
        Dim imgEncoderParams As New EncoderParameters(1)
        imgEncoderParams.Param(0) = New EncoderParameter(Encoder.Quality, lCompression)

        Dim CodecInfo As ImageCodecInfo = GetEncoderInfo("image/jpeg")
        Try
            ' Save the JPEG to the specified path and file name, using the encoder info object and encoder parameters object
            image.Save(szFileName, CodecInfo, imgEncoderParams)

        Catch ex As Exception
            MessageBox.Show(ex.Message, " Attention !", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Function ConvertBMP(ByVal BMPFullPath As String, ByVal imgFormat As System.Drawing.Imaging.ImageFormat) As Boolean
        Try
            Dim NewImageFile As String
            Dim Img As New Bitmap(BMPFullPath)

            NewImageFile = System.IO.Path.GetDirectoryName(BMPFullPath)
            NewImageFile &= System.IO.Path.GetFileNameWithoutExtension(BMPFullPath)
            NewImageFile &= "." & imgFormat.ToString

            Img.Save(NewImageFile, imgFormat)
            Return True

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when no installed encoder has that MIME type.
    ''' </summary>
    Public Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        ' Get image codecs for all image formats
        Dim encoders() As ImageCodecInfo = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        Dim j As Integer

        ' Find the correct image codec
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then
                Return encoders(j)
            End If
        Next

        Return Nothing

    End Function

    Private Sub ExtractMetaData(ByVal listBox As System.Windows.Forms.ListBox)
        Dim nbtour As Integer
        Dim ENC As System.Text.Encoding
        Dim pbIN As Form = New Form
        ENC = System.Text.Encoding.Default
        Dim rtrn As String
        Dim bid As PropertyItem
        Dim oListOfPropty() As PropertyItem = _imgTmp.PropertyItems
        rtrn = ""
        nbtour = 0
        bid = Nothing

        pbIN.Show()
        listBox.Items.Clear()

        Try
            For Each bid In oListOfPropty

                rtrn = "Property Item " & nbtour.ToString()
                listBox.Items.Add(rtrn)

                rtrn = "   iD: 0x" & bid.Id.ToString("x") & " - " & bid.Id.ToString()
                listBox.Items.Add(rtrn)

                rtrn = "   type: " & bid.Type.ToString()
                listBox.Items.Add(rtrn)

                rtrn = "   length: " & bid.Len.ToString() & " bytes"
                listBox.Items.Add(rtrn)

                If bid.Type = ExifDataTypes.AsciiString Then
                    rtrn = "   Value: " & ENC.GetString(bid.Value)
                    listBox.Items.Add(rtrn)
                End If

                nbtour += 1
            Next

        Catch ex As ArgumentException
            MsgBox("There was an error. Make sure the path to the image file is valid.")
        End Try

    End Sub

    ''' <summary>
    ''' Only one trailing NUL is removed.
    ''' </summary>
    Private Function GetString(ByVal B As Byte()) As String

        Dim ENC As System.Text.Encoding = System.Text.Encoding.Default
        Dim Str As String = ENC.GetString(B)
        '   si la dernière position est nulle alors tronquer la chaîne
        If Str.EndsWith(Chr(0)) Then Str = Str.Substring(0, Str.Length - 1)

        Return Str

    End Function

    ''' <summary>
    ''' Any failure, such as no image open, counts as not defined, so the getters above return
    ''' their defaults.
    ''' </summary>
    Private Function IsPropertyDefined(ByVal PID As Integer) As Boolean
        Try
            Return (Array.IndexOf(_imgTmp.PropertyIdList, PID) > -1)
        Catch
            Return False
        End Try
    End Function
#End Region

#Region "structures"
    ''' <summary>
    ''' Both halves are read as signed Int32, so an unsigned EXIF value of 2^31 or more comes
    ''' out negative.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Structure Rational

        ' numérateur, entier signé
        Public Numerator As Int32

        ' dénominateur, entier signé
        Public Denominator As Int32

        Public Function ToString(Optional ByVal Delimiter As String = "/") As String

            Return Numerator & Delimiter & Denominator

        End Function

        ''' <summary>
        ''' Floating division: a zero denominator gives infinity or NaN, not an exception.
        ''' </summary>
        Public Function ToDouble() As Double
            Return CDbl(Numerator / Denominator)
        End Function

    End Structure

    '   types de données des tags Exif
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Enum ExifDataTypes As Short
        ''' <summary>
        ''' Field type codes of EXIF/TIFF tags; PropertyItem.Type holds one of these.
        ''' </summary>
        UnsignedByte = 1
        AsciiString = 2
        UnsignedShort = 3
        UnsignedLong = 4
        UnsignedRational = 5
        SignedByte = 6
        Undefined = 7
        SignedShort = 8
        SignedLong = 9
        SignedRational = 10
        SingleFloat = 11
        DoubleFloat = 12
    End Enum

    Private Structure ExifTag

        'adresse du tag
        Public Id As UInt16

        'type des données associées
        Public type As Int16

        'longueur en bytes
        Public len As Int16

        'valeurs associées
        Public Value As Byte()

    End Structure

    ''' <summary>
    ''' A default value has Den 0; IniRatCoord sets 1.
    ''' </summary>
    Private Structure Rat1Coord
        '   numérateur dénominateur Integer 
        Public Num As Integer
        Public Den As Integer
    End Structure

    Private Structure Rat3Coord
        '   coordonnée en 3 x 2 rationnels de type gps : référence, degré, minute et seconde
        Public Ref As String
        Public Deg As Rat1Coord
        Public Min As Rat1Coord
        Public Sec As Rat1Coord
    End Structure

    ''' <summary>
    ''' For altitude, Deg holds the metres and Ref is "0" or "1".
    ''' </summary>
    Private Structure Sng1Coord
        Public Ref As String
        Public Deg As Double
        Public Min As Double
        Public Sec As Double

    End Structure

    Private Structure Sng3Coord
        Public Lat As Sng1Coord
        Public Lon As Sng1Coord
        Public Alt As Sng1Coord

    End Structure

    Public Structure TCrdExif
        Public NomFichier As String
        Public Latitude As String
        Public Longitude As String
        Public Altitude As String
        Public xDate As String ' aaaa:mm:dd formatting
        Public xHeure As String ' hh:mm:ss formatting
        Public Répertpoire As String
    End Structure

    ''' <summary>
    ''' Values are absolute; the sign lives in the letter or in the "0"/"1" altitude code.
    ''' </summary>
    Private Structure USng3Coord
        Public CarLat As String '   lettre N ou S
        Public ValLat As Double '   valeur absolue
        Public CarLon As String '   lettre E ou W
        Public ValLon As Double '   valeur absolue
        Public CarAlt As String '   "0" ou "1"
        Public ValAlt As Double '   valeur absolue
        Public CrdFmt As String
    End Structure
#End Region

End Class
