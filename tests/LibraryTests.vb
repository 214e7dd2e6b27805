''' <summary>
''' One test a job of the library GpsExif (shared/JOBS.md, L1 to L11), through Coord as frmEXIF calls it.
''' </summary>
Public Class LibraryTests

    <Fact>
    Public Sub L1_OpenPhoto()
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(36864, 7, Text.Encoding.ASCII.GetBytes("0231"))})
        Dim c As New GpsExif.Coord
        Assert.True(c.Open(p))
        Assert.Equal("2.3.1", c.GetExifVersion)
        Assert.Equal("2.2.0.0", c.GetGpsVersion)
        ' Reflection reads the private temporary copy that Open makes, so the test can check that
        ' Close deletes it.
        Dim tmp As String = CStr(GetType(GpsExif.Coord).GetField("_fileTemp", Prive).GetValue(c))
        Assert.True(File.Exists(tmp))
        c.Close()
        Assert.False(File.Exists(tmp))
    End Sub

    <Fact>
    Public Sub L2_ReadPositionAndDates()
        ' S, W and an altitude reference byte of 1 must each make their value negative: 33°30'
        ' gives -33.5, 70°15' gives -70.25 and 1225/100 m gives -12.25.
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(1, 2, Ascii("S")), Tag(2, 5, Rats(33, 1, 30, 1, 0, 1)), Tag(3, 2, Ascii("W")),
            Tag(4, 5, Rats(70, 1, 15, 1, 0, 1)), Tag(5, 1, {1}), Tag(6, 5, Rats(1225, 100)), Tag(7, 5, Rats(8, 1, 0, 1, 4, 1))})
        Dim c As New GpsExif.Coord With {.TlocMoinsUtc = 2}
        Dim lon, lat, alt As Double
        Dim g As String = "", x As String = "", fmt As String = "", msg As String = ""
        Assert.True(c.Read(p, lon, lat, alt, g, x, fmt, msg))
        Assert.Equal({-70.25, -33.5, -12.25}, {lon, lat, alt})
        ' The GPS time stays as stored, 08:00:04, while the original date is the local 10:00:04,
        ' two hours later.
        Assert.Equal("2024:05:06 08:00:04", g)
        Assert.Equal("2024:05:06 10:00:04", x)
        ' All denominators are 1, so the format read back has no decimals.
        Assert.Equal("D0M0S0", fmt)
        Assert.Contains("GpsLongitude " & vbTab & "W 70/1 - 15/1 - 0/1", msg)
    End Sub

    <Fact>
    Public Sub L3_WritePositionAndDates()
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(270, 2, Text.Encoding.GetEncoding(1252).GetBytes("Tour Eiffel, été" & Chr(0)))})
        Dim c As New GpsExif.Coord
        ' With the mask "10001" only the longitude and the original date are expected to be
        ' written; latitude and altitude read back 0. The UTM lines are still computed from both
        ' coordinates.
        Assert.True(c.Write(p, 2.2945, 48.8584, 35.5, "2024:05:06 08:00:04", "2024:01:02 03:04:05", "D0M0S2", "10001"))
        c.Close()
        Dim r = Lire(p)
        Assert.Equal(2.2945, CDbl(r(0)), 5)
        Assert.Equal(0.0, r(1))
        Assert.Equal(0.0, r(2))
        Assert.Equal("2024:01:02 03:04:05", r(4))
        Dim tags As String = c.GetMessage(p, "Exif")
        Assert.Contains("TestMake", tags)
        Assert.Contains("Easting=448252 m", tags)
        ' Numbers in the UTM lines follow the current culture; the expected comma assumes a
        ' comma-decimal culture.
        Assert.Contains("Northing=5411954,91 m", tags)
        Using b As New Bitmap(p)
            ' The description also carries the UTM lines, so only its end is compared with the
            ' original Windows-1252 text.
            Assert.EndsWith("Tour Eiffel, été" & Chr(0), Text.Encoding.GetEncoding(1252).GetString(b.GetPropertyItem(270).Value))
        End Using
    End Sub

    <Fact>
    Public Sub L4_MapDatum()
        Dim p As String = Photo(NewDir(), "a.jpg")
        Dim c As New GpsExif.Coord
        c.Open(p)
        Assert.Equal("", c.ReadMapDatum())
        ' The datum is set on the open photo and is expected to reach the file only through the
        ' following Write and Close.
        c.WriteMapDatum("NTF")
        c.Write(p, 2.2945, 48.8584, 35.5, "2024:05:06 08:00:04", "", "D0M0S2", "11100")
        c.Close()
        Assert.Equal("NTF", Lire(p)(6))
    End Sub

    <Fact>
    Public Sub L5_DateTags()
        Dim p As String = Photo(NewDir(), "a.jpg")
        Dim c As New GpsExif.Coord
        c.WriteXDateTime(p, "2024:01:02 03:04:05", "Dig")
        c.WriteXDateTime(p, "2024:01:02 07:08:09", "Gps")
        c.Write(p, 2.2945, 48.8584, 35.5, "", "", "D0M0S2", "11100")
        c.Close()
        ' With no kind the original date is read. The "Mdf" kind, never written, reads as the null
        ' date-time.
        Assert.Equal("2024:05:06 10:00:04", c.ReadXDateTime(p))
        Assert.Equal("2024:01:02 03:04:05", c.ReadXDateTime(p, "Dig"))
        Assert.Equal(GpsExif.Util._DateTimeNull, c.ReadXDateTime(p, "Mdf"))
        ' The GPS time written alone comes back on the original date's day, not on 2024:01:02.
        Assert.Equal("2024:05:06 07:08:09", c.ReadXDateTime(p, "Gps"))
    End Sub

    <Fact>
    Public Sub L6_TagReports()
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(40093, 1, Text.Encoding.Unicode.GetBytes("Moi" & Chr(0))), Tag(18, 2, Ascii("WGS84")), Tag(274, 3, {8, 0})})
        Dim c As New GpsExif.Coord
        Dim exif As String = c.GetMessage(p, "Exif")
        Assert.Contains("Fabricant    " & vbTab & "TestMake", exif)
        Assert.Contains("Date Originale " & vbTab & "2024:05:06 10:00:04", exif)
        ' Orientation value 8 is expected as "Rotation 270", with the line ending there.
        Assert.Contains("Orientation  " & vbTab & "Rotation 270" & vbCrLf, exif)
        Assert.Contains("GpsMapDatum  " & vbTab & "WGS84", c.GetMessage(p, "Gps"))
        Assert.Contains("Auteur       " & vbTab & "Moi", c.GetMessage(p, "WinXP"))
        c.Close()
    End Sub

    <Fact>
    Public Sub L7_BatchWriteLists()
        Dim d As String = NewDir()
        Dim p As String = Photo(d, "a.jpg")
        Dim c As New GpsExif.Coord With {.TlocMoinsUtc = 2}
        ' The track's fixes are 10 s apart and the photo falls 4 s after the first. That gives
        ' longitude 4 + 0.4 * 0.1 = 4.04, altitude 100 + 0.4 * 10 = 104, and latitude 46
        ' throughout.
        Dim lignes = RulesTests.Batch(c, ProgramTests.Trace(NewDir(), 2), d)
        RulesTests.VerifLigne(lignes.Single(), "a.jpg", 4.04, 46, 104, "2024:05:06 ; 10:00:04 ; 10:00:04")
        Assert.EndsWith(" ; " & d, lignes.Single())
        ' Building the lines does not write the photo: its longitude stays 0.
        Assert.Equal(0.0, Lire(p)(0))
    End Sub

    <Fact>
    Public Sub L8_UtmLines()
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(270, 2, Ascii("Easting=1 m" & vbCrLf & "Titre" & vbCrLf & "Northing=2 m"))})
        Dim c As New GpsExif.Coord
        c.Open(p)
        ' The old Easting and Northing lines are replaced and the other description lines kept.
        ' 100.5 is written without trailing zeros.
        c.writeUtm_E_N(100.5, 200.25)
        Dim tags As String = c.GetMessage(p, "Exif")
        Assert.Contains("Easting=100,5 m", tags)
        Assert.Contains("Northing=200,25 m", tags)
        Assert.Contains("Titre", tags)
        Assert.DoesNotContain("Easting=1 m", tags)
        ' UTMTagId moves the lines to the tag that ReadArtist reads, each line ending with CrLf.
        c.UTMTagId = 315
        c.writeUtm_E_N(7, 8)
        Assert.Equal("Easting=7 m" & vbCrLf & "Northing=8 m" & vbCrLf, c.ReadArtist)
        c.Close()
    End Sub

    <Fact>
    Public Sub L9_XPAndArtist()
        Dim p As String = Photo(NewDir(), "a.jpg", extra:={Tag(40091, 1, Text.Encoding.Unicode.GetBytes("Opéra de Sydney" & Chr(0)))})
        Dim c As New GpsExif.Coord
        Dim t As String = "", cm As String = "", a As String = "", k As String = "", s As String = ""
        c.ReadXPProperty(p, t, cm, a, k, s)
        ' An absent author is expected as "...".
        Assert.Equal({"Opéra de Sydney", "..."}, {t, a})
        ' A value assigned to ReadArtist is expected to read back unchanged.
        c.ReadArtist = "Moi"
        Assert.Equal("Moi", c.ReadArtist)
        c.Close()
    End Sub

    <Fact>
    Public Sub L10_JpegHelpers()
        Dim p As String = Path.Combine(NewDir(), "q.jpg")
        Using b As New Bitmap(32, 32)
            ' Quality 50 is passed to the JPEG encoder; the test only checks that the file reopens
            ' as JPEG.
            GpsExif.Coord.SaveJPGWithCompressionSetting(b, p, 50)
        End Using
        Using b As New Bitmap(p)
            Assert.Equal(ImageFormat.Jpeg.Guid, b.RawFormat.Guid)
        End Using
        Assert.Equal("image/jpeg", GpsExif.Coord.GetEncoderInfo("image/jpeg").MimeType)
        ' An unknown MIME type gives Nothing rather than an exception.
        Assert.Null(GpsExif.Coord.GetEncoderInfo("image/none"))
    End Sub

    <Fact>
    Public Sub L11_Utilities()
        Assert.True(GpsExif.Util.VerfStrDateTime("2024:02:29 23:59:59", True))
        ' 2023 is not a leap year, so TryParseExact rejects February 29. Single-digit fields fail
        ' the length test of 19.
        Assert.False(GpsExif.Util.VerfStrDateTime("2023:02:29 10:00:00", True))
        Assert.False(GpsExif.Util.VerfStrDateTime("2024:5:6 10:00:04", True))
        ' The null date-time counts as valid only with AcceptNull True.
        Assert.True(GpsExif.Util.VerfStrDateTime(GpsExif.Util._DateTimeNull, True))
        Assert.False(GpsExif.Util.VerfStrDateTime(GpsExif.Util._DateTimeNull, False))
        Assert.True(GpsExif.Util.VerfStrDat10("2024:05:06"))
        Assert.False(GpsExif.Util.VerfStrDat10("2024-05-06"))
        ' Shifts cross midnight and the year: 23:00 + 2.5 h gives 01:30 the next day.
        Assert.Equal("2024:05:07 01:30:00", GpsExif.Util.AddDateStr("2024:05:06 23:00:00", 2.5))
        Assert.Equal("2023:12:31 23:00:00", GpsExif.Util.AddDateStr("2024:01:01 01:00:00", -2))
        Assert.True(GpsExif.Util.VerfFmtCoord("D0M4S0"))
        ' Each decimal count must be 0, 2, 4 or 6, and the letters must come in D, M, S order.
        Assert.False(GpsExif.Util.VerfFmtCoord("D0M0S3"))
        Assert.False(GpsExif.Util.VerfFmtCoord("M0D0S0"))
        Dim u As New GpsExif.Util
        ' The null date-time falls back to the DateTimePicker minimum; a valid date makes the
        ' round trip unchanged.
        Assert.Equal(DateTimePicker.MinimumDateTime, u.GetDTfromExifDT(GpsExif.Util._DateTimeNull))
        Assert.Equal("2024:05:06 10:00:04", u.GetExifDTfromDT(u.GetDTfromExifDT("2024:05:06 10:00:04")))
    End Sub

    <Fact>
    Public Sub UtmConversionsBothWays()
        Dim u As New GpsExif.Util
        Dim x, y, z, lon, lat As Double
        u.CvLLToUtm(2.2945, 48.8584, x, y, z)
        ' Eiffel Tower: zone 31, easting 448252.0, northing 5411954.9.
        Assert.Equal({31.0, 448252.0, 5411954.9}, {z, Math.Round(x, 1), Math.Round(y, 1)})
        u.CvUTMToLL(x, y, z, lon, lat)
        Assert.Equal({2.2945, 48.8584}, {Math.Round(lon, 5), Math.Round(lat, 5)})
        ' Sydney: Floor(331.2153 / 6) + 1 = 56, made -56 for the south, and the northing includes
        ' 10,000,000 m.
        u.CvLLToUtm(151.2153, -33.8568, x, y, z)
        Assert.Equal({-56.0, 334900.6, 6252288.8}, {z, Math.Round(x, 1), Math.Round(y, 1)})
        u.CvUTMToLL(x, y, z, lon, lat)
        ' Each inverse conversion must recover the input to five decimals.
        Assert.Equal({151.2153, -33.8568}, {Math.Round(lon, 5), Math.Round(lat, 5)})
    End Sub

End Class
