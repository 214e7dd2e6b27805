''' <summary>
''' The rules that the jobs rest on: NMEA and points tracks, time matching and interpolation,
''' DnMnSn formats and rational coordinates, dates.
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' Builds an NMEA sentence from its body: a leading dollar sign, then a star and the XOR
    ''' checksum of the body as two upper-case hex digits, so tests can write valid lines and spoil
    ''' some on purpose.
    ''' </summary>
    Friend Shared Function Nmea(ByVal body As String) As String
        Dim x As Integer = 0
        For Each ch As Char In body
            x = x Xor AscW(ch)
        Next
        Return "$" & body & "*" & x.ToString("X2")
    End Function

    ''' <summary>
    ''' BatchWrite without the dialog: the lines it would write, and the track points and
    ''' messages it gives on the way.
    ''' </summary>
    Friend Shared Function Batch(ByVal c As GpsExif.Coord, ByVal trace As String, ByVal d As String, Optional ByRef points() As String = Nothing, Optional ByRef msg As List(Of String) = Nothing) As String()
        ' Both output files are deleted first, so what is read afterwards comes only from this
        ' run; a file that BatchWrite does not write reads back as an empty array.
        Dim fichiers = {"CoordToWrite.txt", "SeeCoordList.txt"}.Select(Function(n) Path.Combine(Application.StartupPath, n)).ToArray()
        For Each f As String In fichiers
            File.Delete(f)
        Next
        msg = Dialogues(Sub() c.BatchWrite(trace, d, "D0M4S0", False))
        ' SeeCoordList.txt holds the track points as parsed, and CoordToWrite.txt holds one line
        ' per photo that gets coordinates.
        points = If(File.Exists(fichiers(1)), File.ReadAllLines(fichiers(1)), {})
        Return If(File.Exists(fichiers(0)), File.ReadAllLines(fichiers(0)), {})
    End Function

    ''' <summary>
    ''' A line of the batch: name ; lon ; lat ; alt ; date ; photo time ; track time ; folder.
    ''' </summary>
    Friend Shared Sub VerifLigne(ByVal l As String, ByVal nom As String, ByVal lon As Double, ByVal lat As Double, ByVal alt As Double, ByVal dates As String)
        ' Coordinates are compared after rounding to five decimals, so the printed precision does
        ' not matter; fields 4 to 6 are joined back to check the date, photo time and track time
        ' together.
        Dim c() As String = Split(l, " ; ")
        Assert.Equal(nom, c(0))
        Assert.Equal({lon, lat, alt}, {Math.Round(CDbl(c(1)), 5), Math.Round(CDbl(c(2)), 5), Math.Round(CDbl(c(3)), 5)})
        Assert.Equal(dates, c(4) & " ; " & c(5) & " ; " & c(6))
    End Sub

    <Fact>
    Public Sub NmeaChecksumAndSentences()
        Dim d As String = NewDir()
        Photo(d, "a.jpg", "2024:05:06 10:00:05")
        Dim trace As String = Path.Combine(d, "t.nme")
        ' Only the sentences at 08:00:00 and 08:00:10 are expected as points: the void RMC and the
        ' GGA before it give none, the 08:00:05 RMC has a spoiled checksum, and so does the last
        ' GGA, which is why 08:00:10 keeps altitude 100 and not 110.
        File.WriteAllLines(trace, {
            Nmea("GPRMC,075940.000,V,,,,,,,060524,,,N"),
            Nmea("GPGGA,075950.000,4500.0000,N,00300.0000,E,1,07,1.3,50.0,M,0.0,M,,"),
            Nmea("GPRMC,080000.000,A,4600.0000,N,00400.0000,E,0.1,0.0,060524,,,A"),
            Nmea("GPGGA,080000.000,4600.0000,N,00400.0000,E,1,07,1.3,100.0,M,0.0,M,,"),
            Nmea("GPRMC,080005.000,A,4700.0000,N,00500.0000,E,0.1,0.0,060524,,,A").Replace("*", "0*"),
            Nmea("GPRMC,080010.000,A,4630.0000,S,00430.0000,W,0.1,0.0,060524,,,A"),
            Nmea("GPGGA,080010.000,4630.0000,S,00430.0000,W,1,07,1.3,110.0,M,0.0,M,,") & "0"})
        Dim points() As String = Nothing
        Dim lignes = Batch(New GpsExif.Coord With {.TlocMoinsUtc = 2}, trace, d, points)
        Assert.Equal({"2024:05:06;08:00:00;4;46;100", "2024:05:06;08:00:10;-4,5;-46,5;100"}, points)
        ' The photo at 10:00:05 local minus 2 h is 08:00:05 UTC, halfway between the two points:
        ' lon (4 + -4.5)/2 = -0.25, lat (46 + -46.5)/2 = -0.25, alt 100.
        VerifLigne(lignes.Single(), "a.jpg", -0.25, -0.25, 100, "2024:05:06 ; 10:00:05 ; 10:00:05")
    End Sub

    <Fact>
    Public Sub PointsTrack()
        Dim d As String = NewDir()
        Photo(d, "a.jpg", "2024:05:06 10:00:15")
        Dim trace As String = Path.Combine(d, "t.pts")
        ' The lines mix ";" and tab separators, d/m/yy and dd:mm:yy dates, and give the two
        ' coordinates in either order; the expected points all come out as date;time;lon;lat;alt
        ' followed by the extra fields as written.
        File.WriteAllLines(trace, {"P1;46.5;4.25;120;6/5/24;8:0:0;x", "P2" & vbTab & "4.5" & vbTab & "46" & vbTab & "130" & vbTab & "06:05:24" & vbTab & "08:00:10", "P3;4.75;46;150;6/5/24;8:0:20"})
        Dim points() As String = Nothing
        Dim lignes = Batch(New GpsExif.Coord With {.TlocMoinsUtc = 2}, trace, d, points)
        Assert.Equal({"2024:05:06;08:00:00;4.25;46.5;120;8:0:0;x", "2024:05:06;08:00:10;4.5;46;130;08:00:10", "2024:05:06;08:00:20;4.75;46;150;8:0:20"}, points)
        ' 10:00:15 local is 08:00:15 UTC, between P2 and P3: lon (4.5 + 4.75)/2 = 4.625, lat 46,
        ' alt (130 + 150)/2 = 140.
        VerifLigne(lignes.Single(), "a.jpg", 4.625, 46, 140, "2024:05:06 ; 10:00:15 ; 10:00:15")
    End Sub

    <Fact>
    Public Sub TimeMatchingAndInterpolation()
        Dim d As String = NewDir()
        Photo(d, "avant.jpg", "2024:05:06 09:59:00")
        Photo(d, "exact.jpg", "2024:05:06 10:00:10")
        Photo(d, "entre.jpg", "2024:05:06 10:00:02")
        Photo(d, "sansdate.jpg", "")
        Photo(d, "apres.jpg", "2024:05:06 10:01:00")
        Dim msg As List(Of String) = Nothing
        Dim lignes = Batch(New GpsExif.Coord With {.TlocMoinsUtc = 2}, ProgramTests.Trace(NewDir(), 2), d, msg:=msg)
        ' Only the two photos inside the track time span get a line; the undated photo and those
        ' before and after the track give none, and one message is expected.
        Assert.Equal(2, lignes.Length)
        VerifLigne(lignes(0), "entre.jpg", 4.02, 46, 102, "2024:05:06 ; 10:00:02 ; 10:00:02")
        Assert.StartsWith("exact.jpg ; 4,100000 ; 46,000000 ; 110,00 ; 2024:05:06 ; 10:00:10 ; 10:00:10", lignes(1))
        Assert.Single(msg)
        ' Track times whose local time falls on another day than their UTC time, either way.
        For Each tloc As Double In {11, -14}
            ' The same photos with a trace built for each offset must give exactly the same lines.
            Assert.Equal(lignes, Batch(New GpsExif.Coord With {.TlocMoinsUtc = tloc}, ProgramTests.Trace(NewDir(), tloc), d))
        Next
    End Sub

    <Fact>
    Public Sub UndatedPhotoSkippedInBatch()
        Dim d As String = NewDir()
        Dim p As String = Photo(d, "a.jpg", "2024:05:06 10:00:04")
        Photo(d, "sansdate.jpg", "")
        Dim c As New GpsExif.Coord With {.TlocMoinsUtc = 2}
        Dim lignes() As String = Nothing
        ' With True the batch shows a dialog; the handler takes _WriteArray before clicking
        ' BtValider, so the lines are caught while the dialog is open.
        Dialogues(Sub() c.BatchWrite(ProgramTests.Trace(NewDir(), 2), d, "D0M4S0", True),
                  Sub(x)
                      lignes = GpsExif.Coord._WriteArray
                      Cliquer("BtValider")(x)
                  End Sub)
        Assert.StartsWith("a.jpg ;", lignes.Single())
        Assert.Equal(4.04, CDbl(Lire(p)(0)), 4)
    End Sub

    <Fact>
    Public Sub FormatsAndRationals()
        Dim p As String = Photo(NewDir(), "a.jpg")
        Dim c As New GpsExif.Coord
        c.Write(p, -4.5, 46.75, 120.5, "2024:05:06 08:00:04", "", "D0M4S0", "11110")
        Dim gps As String = c.GetMessage(p, "Gps")
        ' 46.75 is 46 degrees and 45 minutes, written with four decimals as 450000/10000; -4.5
        ' becomes W with 30 minutes; 120.5 m becomes 12050/100.
        Assert.Contains("N 46 / 1 - 450000/10000 - 0/1", gps)
        Assert.Contains("W 4/1 - 300000/10000 - 0/1", gps)
        Assert.Contains("P 12050/100", gps)
        Assert.Equal("D0M4S0", Lire(p)(5))
        ' Asking for D1M0S0 stores D0M0S2, and the minutes become a whole 45/1 with seconds over
        ' 100.
        c.Write(p, -4.5, 46.75, 120.5, "2024:05:06 08:00:04", "", "D1M0S0", "11110")
        Assert.Equal("D0M0S2", Lire(p)(5))
        Assert.Contains("N 46 / 1 - 45/1 - 0/100", c.GetMessage(p, "Gps"))
        c.Close()
        ' Each format of the Format menu, within the unit of its finest part and the Single that Read gives.
        Dim d As String = NewDir()
        For Each fmt As String In {"D6M0S0", "D4M0S0", "D0M4S0", "D0M2S0", "D0M0S2", "D0M0S0"}
            ' The unit is the size of the finest part in degrees; for D0M4S0 it is min(1,
            ' 0.0001/60, 1/3600), about 1.67e-6.
            Dim unite As Double = Math.Min(10 ^ -Val(fmt(1)), Math.Min(10 ^ -Val(fmt(3)) / 60, 10 ^ -Val(fmt(5)) / 3600))
            ' The relative term allows for the Single precision of the values that Read gives.
            Dim proche = Function(v As Double, w As Double) Math.Abs(v - w) <= unite * 1.001 + Math.Abs(w) * 0.00000012
            For Each pos As Double() In {({2.2945, 45.1234}), ({5.6674, 45.1234}), ({151.2153, 45.1234}), ({-1.25, 45.1234}), ({-70.6483, -33.4569}), ({151.2153, -33.8568})}
                p = Photo(d, fmt & pos(0) & pos(1) & ".jpg")
                c.Write(p, pos(0), pos(1), 120.5, "2024:05:06 08:00:04", "", fmt, "11110")
                c.Close()
                Dim lon, lat, alt As Double
                Dim g As String = "", x As String = "", f As String = ""
                c.Read(p, lon, lat, alt, g, x, f)
                c.Close()
                Assert.True(proche(lon, pos(0)) AndAlso proche(lat, pos(1)), fmt & " " & pos(0) & " " & pos(1) & " : " & lon & " " & lat)
            Next
        Next
    End Sub

    <Fact>
    Public Sub DatesRefusedOrShifted()
        Dim p As String = Photo(NewDir(), "a.jpg", "2024:05:06 01:00:00")
        Dim c As New GpsExif.Coord With {.TlocMoinsUtc = 2}
        ' Each refused Write returns False, and longitude 0.0 shows that nothing was written.
        Assert.False(c.Write(p, 1, 1, 1, "2024:05:06 08:00:04"))
        Assert.False(c.Write(p, 1, 1, 1, "2024:13:06 08:00:04", "", "D0M0S2", "11110"))
        Assert.Equal(0.0, Lire(p)(0))
        Assert.True(c.Write(p, 1, 1, 1, "2024:05:06", "", "D0M0S2", "11110"))
        Dim lon, lat, alt As Double
        Dim g As String = "", x As String = "", fmt As String = ""
        c.Read(p, lon, lat, alt, g, x, fmt)
        ' A date with no time is accepted and reads back as midnight on the previous day.
        Assert.Equal("2024:05:05 00:00:00", g)
        c.Close()
    End Sub

End Class
