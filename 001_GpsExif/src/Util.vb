''' <summary>
''' Fonctions utilitaires de la lib GpsExif : dates-heures Exif "yyyy:MM:dd HH:mm:ss",
''' formats de coordonnées "DnMnSn", fichiers texte du batch et conversions UTM.
''' </summary>
Public Class Util

    Public Shared _StrDateNull As String = "0000:01:01"
    Public Shared _StrTimeNull As String = "00:00:00"
    Public Shared _DateTimeNull As String = _StrDateNull & " " & _StrTimeNull

    '   format d'écriture des coordonnées si le format demandé est refusé
    Public Shared _DftFmtCoord As String = "D0M0S2"

    Private Const FmtExifDT As String = "yyyy:MM:dd HH:mm:ss"

    ''' <summary>
    ''' True when s is a date-time "yyyy:MM:dd HH:mm:ss" with two-digit fields. The null
    ''' date-time is well formed but no date: it counts as valid only when AcceptNull is True,
    ''' and the callers that pass True test it apart.
    ''' </summary>
    Public Shared Function VerfStrDateTime(ByVal s As String, Optional ByVal AcceptNull As Boolean = True) As Boolean
        Dim d As Date
        If s = _DateTimeNull Then Return AcceptNull
        Return Len(s) = 19 AndAlso Date.TryParseExact(s, FmtExifDT, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d)
    End Function

    ''' <summary>
    ''' The same test for a date alone, "yyyy:MM:dd"; the null date is well formed.
    ''' </summary>
    Public Shared Function VerfStrDat10(ByVal s As String) As Boolean
        Return Len(s) = 10 AndAlso VerfStrDateTime(s & " " & _StrTimeNull)
    End Function

    ''' <summary>
    ''' "DnMnSn": D, M and S at positions 1, 3 and 5, each followed by 0, 2, 4 or 6 decimals.
    ''' </summary>
    Public Shared Function VerfFmtCoord(ByVal fmt As String) As Boolean
        Return Len(fmt) = 6 AndAlso UCase(Mid(fmt, 1, 1) & Mid(fmt, 3, 1) & Mid(fmt, 5, 1)) = "DMS" _
            AndAlso InStr("0246", Mid(fmt, 2, 1)) > 0 AndAlso InStr("0246", Mid(fmt, 4, 1)) > 0 _
            AndAlso InStr("0246", Mid(fmt, 6, 1)) > 0
    End Function

    Public Shared Function DTfromExifDT(ByVal s As String) As Date
        Return Date.ParseExact(s, FmtExifDT, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The date-time s shifted by a number of hours (fractions allowed), in the same form.
    ''' </summary>
    Public Shared Function AddDateStr(ByVal s As String, ByVal hours As Double) As String
        Return DTfromExifDT(s).AddHours(hours).ToString(FmtExifDT, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' One element a line; the file is replaced.
    ''' </summary>
    Public Shared Sub SaveStrArrayToFile(ByVal lines() As String, ByVal path As String)
        System.IO.File.WriteAllLines(path, lines)
    End Sub

    ''' <summary>
    ''' For the DateTimePickers: a date that is not valid, the null date-time included, or that
    ''' lies before the pickers' minimum, gives that minimum.
    ''' </summary>
    Public Function GetDTfromExifDT(ByVal s As String) As Date
        Dim d As Date = DateTimePicker.MinimumDateTime
        If VerfStrDateTime(s, False) Then d = New Date(Math.Max(DTfromExifDT(s).Ticks, d.Ticks))
        Return d
    End Function

    Public Function GetExifDTfromDT(ByVal d As Date) As String
        Return d.ToString(FmtExifDT, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Zone receives the UTM zone, negative south of the equator. With Aff the result is shown
    ''' in frmLLtoUTM.
    ''' </summary>
    Public Sub CvLLToUtm(ByVal Lon As Double, ByVal Lat As Double, ByRef UtmX As Double, ByRef UtmY As Double, ByRef Zone As Double, Optional ByVal Aff As Boolean = False)
        Zone = frmLLtoUTM.LL_To_UTM(Lon, Lat, UtmX, UtmY, -1)
        If Lat < 0 Then Zone = -Zone
        If Aff Then
            Dim f As New frmLLtoUTM
            f.Remplir(Zone, UtmX, UtmY, Lon, Lat)
            f.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Zone is negative south of the equator. With Aff the zone, hemisphere, easting and
    ''' northing are asked in frmLLtoUTM; Annuler gives Lon and Lat 0.
    ''' </summary>
    Public Sub CvUTMToLL(ByRef UtmX As Double, ByRef UtmY As Double, ByRef Zone As Double, ByRef Lon As Double, ByRef Lat As Double, Optional ByVal Aff As Boolean = False)
        If Aff Then
            Dim f As New frmLLtoUTM
            f.Remplir(Zone, UtmX, UtmY, Lon, Lat)
            If f.ShowDialog() <> DialogResult.OK Then
                Lon = 0
                Lat = 0
                Exit Sub
            End If
            f.LireUtm(Zone, UtmX, UtmY)
        End If
        frmLLtoUTM.UTM_To_LL(UtmX, UtmY, CInt(Zone), Lon, Lat)
    End Sub

End Class
