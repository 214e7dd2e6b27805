''' <summary>
''' One test a job of RwGpsExif (shared/JOBS.md, P1 to P18), run through frmEXIF as a user runs it.
''' </summary>
Public Class ProgramTests

    ''' <summary>
    ''' The local UTC offset in hours at this moment, so expected texts follow the machine's time
    ''' zone; a zone at UTC+2 gives 2.
    ''' </summary>
    Private Shared ReadOnly Offset As Double = TimeZoneInfo.Local.GetUtcOffset(Now).TotalHours

    <Fact>
    Public Sub P1_Start()
        Dim d As String = Dossier()
        ' Maintien keeps the boxes empty at start. The format and the datum chosen here must
        ' survive closing and restarting.
        Dim f = Ouvrir(d, "Maintien")
        f.mnuFormatD0M4S0.PerformClick()
        ' Clic raises Click on the datum box, which opens an input box answered with NTF.
        Dialogues(Sub() Clic(f.bxtMapDatum), Saisir("NTF"))
        f.Close()
        ' Demarrer without Regler shows what the closed window saved.
        f = Demarrer()
        Assert.Equal("NTF", f.bxtMapDatum.Text)
        ' _LmUAuto True, set by Ouvrir, checks the automatic offset, which then shows the local
        ' offset.
        Assert.True(f.mnuOptionsTlocMutcAuto.Checked)
        Assert.Equal(CStr(Offset), f.bxtTLocMoinsUtC.Text)
        Assert.Equal(2, f.ListImg.Items.Count)
        Assert.Equal(Path.Combine(d, "a.jpg"), f.txt_filepath.Text)
        Assert.Equal("D0M4S0", f.bxtFormat.Text)
        ' Menu check marks are expected only after Popup, so the menu is opened first.
        Deplier(f.mnuOptions)
        Assert.True(f.mnuOptionsMaintienAuto.Checked)
        Assert.False(f.mnuOptionsLectureAuto.Checked)
        f.Close()
    End Sub

    <Fact>
    Public Sub P2_LoadFolder()
        Dim d As String = Dossier()
        ' The program starts on an empty folder, then loads the folder d through the folder
        ' dialog.
        Dim f = Ouvrir(NewDir())
        Dialogues(Sub() f.mnuFichierOuvrirDossier.PerformClick(), Choisir(d))
        ' Row order depends on the folder listing, hence the sort.
        Assert.Equal({"a.jpg", "b.jpg"}, f.ListImg.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray())
        Assert.Equal(Path.Combine(d, f.ListImg.Items(0).Text), f.txt_filepath.Text)
        Assert.NotNull(f.Pict.Image)
        Assert.Equal("48,8584", Math.Round(CDbl(Ligne(f, "a.jpg").SubItems(2).Text), 4).ToString())
        ' Column 2 holds the latitude; b.jpg has no position and shows 0.
        Assert.Equal("0", Ligne(f, "b.jpg").SubItems(2).Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P3_AddPhoto()
        Dim d As String = Dossier()
        Dim f = Ouvrir(d, name:="b.jpg")
        ' c.jpg, in another folder, has only a southern latitude of 33°30'.
        Dim p As String = Photo(NewDir(), "c.jpg", extra:={Tag(1, 2, Ascii("S")), Tag(2, 5, Rats(33, 1, 30, 1, 0, 1))})
        Dialogues(Sub() f.mnuFichierOuvrirFicSeul.PerformClick(), Choisir(p))
        Assert.Equal(3, f.ListImg.Items.Count)
        ' The third row keeps its own folder in column 6, and the boxes show the new photo.
        Assert.Equal(Path.GetDirectoryName(p), f.ListImg.Items(2).SubItems(6).Text)
        Assert.Equal(p, f.txt_filepath.Text)
        Assert.Equal("Sud", f.cbLatRef.Text)
        Assert.Equal("33", f.txtLatDeg.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P4_MoveBetweenPhotos()
        Dim f = Ouvrir(Dossier())
        ' The direction of the first move depends on which photo heads the list.
        Dim premier As Boolean = f.ListImg.Items(0).Text = "a.jpg"
        If premier Then f.BtImgSuivante.PerformClick() Else f.BtImgPrécédente.PerformClick()
        Assert.EndsWith("b.jpg", f.txt_filepath.Text)
        ' b.jpg has no position, so Lecture Auto fills in 0.
        Assert.Equal("0", f.txtLatDeg.Text)
        If premier Then f.BtImgPrécédente.PerformClick() Else f.BtImgSuivante.PerformClick()
        Assert.EndsWith("a.jpg", f.txt_filepath.Text)
        Assert.Equal("48", f.txtLatDeg.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P5_ReadSelection()
        Dim f = Ouvrir(Dossier(), "Maintien")
        ' With Maintien nothing is read at start.
        Assert.Equal("", f.txtLatDeg.Text)
        f.mnuSélectionnerTout.PerformClick()
        ' The only dialog, the count message, gets the default OK.
        Dim msg = Dialogues(Sub() f.BtReadSel.PerformClick())
        Assert.Contains("2 photos ont été lues", msg.Single())
        Dim a As ListViewItem = Ligne(f, "a.jpg")
        ' Columns 1 to 5 hold longitude, latitude, altitude, GPS date-time and original date-time.
        Assert.Equal(2.2945, Math.Round(CDbl(a.SubItems(1).Text), 5))
        Assert.Equal(48.8584, Math.Round(CDbl(a.SubItems(2).Text), 5))
        Assert.Equal(35.5, CDbl(a.SubItems(3).Text))
        Assert.EndsWith("08:00:04", a.SubItems(4).Text)
        Assert.Equal("2024:05:06 10:00:04", a.SubItems(5).Text)
        Assert.Equal("48", f.txtLatDeg.Text)
        ' The seconds 3024/100 of a.jpg set the format D0M0S2.
        Assert.Equal("D0M0S2", f.bxtFormat.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P6_WriteSelection()
        Dim d As String = Dossier()
        Dim f = Ouvrir(d)
        ' Lecture Auto has filled the boxes from a.jpg. These values go to both photos, with the
        ' datum from the _MapDatum setting and without altitude.
        f.CkMapDatum.Checked = True
        f.CkAltitude.Checked = False
        f.mnuSélectionnerTout.PerformClick()
        Dim msg = Dialogues(Sub() f.BtWriteSel.PerformClick())
        Assert.Contains("2 photos ont été écrites", msg.Single())
        f.Close()
        For Each n As String In {"a.jpg", "b.jpg"}
            Dim r = Lire(Path.Combine(d, n))
            Assert.Equal(2.2945, CDbl(r(0)), 4)
            Assert.Equal(48.8584, CDbl(r(1)), 4)
            Assert.EndsWith("08:00:04", CStr(r(3)))
            Assert.Equal("2024:05:06 10:00:04", r(4))
            Assert.Equal("WGS84", r(6))
        Next
        ' With altitude unchecked, b.jpg keeps its 0.
        Assert.Equal(0.0, Lire(Path.Combine(d, "b.jpg"))(2))
        ' An altitude box that cannot be read leaves the photo's altitude as it was.
        f = Ouvrir(d)
        f.txtAltitude.Text = ""
        Dialogues(Sub() f.BtWriteSel.PerformClick())
        f.Close()
        Assert.Equal(35.5, Lire(Path.Combine(d, "a.jpg"))(2))
    End Sub

    ''' <summary>
    ''' An NMEA track of two fixes, 10 s apart, at local time 10:00:00 and 10:00:10 of the photos' day.
    ''' </summary>
    Friend Shared Function Trace(ByVal d As String, ByVal tloc As Double) As String
        ' Local 10:00:00 minus the offset gives the UTC time that NMEA carries: tloc 2 gives
        ' 08:00:00.
        Dim t0 As Date = New Date(2024, 5, 6, 10, 0, 0).AddHours(-tloc)
        Dim l As New List(Of String)
        For Each k In {0, 10}
            Dim t As Date = t0.AddSeconds(k)
            ' In NMEA dddmm.mmmm form these are 4°00' then 4°06', that is 4.0° and 4.1°.
            Dim lon As String = If(k = 0, "00400.0000", "00406.0000")
            l.Add(RulesTests.Nmea("GPRMC," & t.ToString("HHmmss") & ".000,A,4600.0000,N," & lon & ",E,0.1,0.0," & t.ToString("ddMMyy") & ",,,A"))
            ' The GGA altitude rises from 100 to 110 m over the 10 s.
            l.Add(RulesTests.Nmea("GPGGA," & t.ToString("HHmmss") & ".000,4600.0000,N," & lon & ",E,1,07,1.3," & (100 + k) & ".0,M,0.0,M,,"))
        Next
        Dim p As String = Path.Combine(d, "trace.nmea")
        File.WriteAllLines(p, l)
        Return p
    End Function

    <Fact>
    Public Sub P7_BatchFromTrack()
        Dim d As String = NewDir()
        Dim p As String = Photo(d, "a.jpg")
        Dim f = Ouvrir(d)
        ' The offset must match the track's so that the photo's 10:00:04 falls 4 s into it.
        f.bxtTLocMoinsUtC.Text = "2"
        Dim chemin As String = Trace(NewDir(), 2)
        ' The file dialog gets the track and the question gets Yes. The validation window gets
        ' BtAnnuler, which must leave the photo unwritten.
        Dialogues(Sub() f.BtBatchWrite.PerformClick(), Choisir(chemin), Repondre(DialogResult.Yes), Cliquer("BtAnnuler"))
        Assert.Equal(0.0, Lire(p)(0))
        Dim lignes() As String = Nothing
        Dim msg = Dialogues(Sub() f.BtBatchWrite.PerformClick(), Choisir(chemin), Repondre(DialogResult.Yes),
                            Sub(x)
                                ' The lines are taken from Coord._WriteArray while the validation
                                ' window is still open, before BtValider.
                                lignes = GpsExif.Coord._WriteArray
                                Cliquer("BtValider")(x)
                            End Sub)
        ' There are three dialogs: file, question and validation.
        Assert.Equal(3, msg.Count)
        RulesTests.VerifLigne(lignes.Single(), "a.jpg", 4.04, 46, 104, "2024:05:06 ; 10:00:04 ; 10:00:04")
        Dim r = Lire(p)
        Assert.Equal(4.04, CDbl(r(0)), 4)
        Assert.Equal(46.0, CDbl(r(1)), 4)
        Assert.Equal(104.0, CDbl(r(2)), 2)
        ' The GPS date-time is written in UTC: 10:00:04 minus 2 hours.
        Assert.Equal("2024:05:06 08:00:04", r(3))
        f.Close()
    End Sub

    <Fact>
    Public Sub P8_ClearBoxes()
        Dim f = Ouvrir(Dossier())
        Assert.Equal("48", f.txtLatDeg.Text)
        ' BtRaz empties every box and swaps the GPS date picker for its empty placeholder.
        f.BtRaz.PerformClick()
        Assert.Equal("", f.txtLatDeg.Text)
        Assert.Equal("", f.CbLonRef.Text)
        Assert.Equal("", f.txtAltitude.Text)
        Assert.False(f.DTGpsPicker.Visible)
        Assert.True(f.DtGpsVide.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub P9_DisplayFormat()
        Dim f = Ouvrir(Dossier())
        ' D6M0S0 puts the whole angle in degrees: 48 + 51/60 + 30.24/3600 = 48.8584, with six
        ' decimals and 0 minutes.
        f.mnuFormatD6M0S0.PerformClick()
        Assert.Equal(48.8584, Math.Round(CDbl(f.txtLatDeg.Text), 4))
        ' The split on a comma assumes a comma-decimal culture.
        Assert.Equal(6, f.txtLatDeg.Text.Split(","c)(1).Length)
        Assert.Equal("0", f.txtLatMin.Text)
        f.mnuFormatD0M4S0.PerformClick()
        Assert.Equal("48", f.txtLatDeg.Text)
        ' D0M4S0 folds the seconds into the minutes: 51 + 30.24/60 = 51.504.
        Assert.Equal(51.504, Math.Round(CDbl(f.txtLatMin.Text), 3))
        Deplier(f.mnuFormat)
        Assert.True(f.mnuFormatD0M4S0.Checked)
        Assert.False(f.mnuFormatD6M0S0.Checked)
        f.Close()
    End Sub

    <Fact>
    Public Sub P10_Options()
        Dim d As String = Dossier()
        Dim f = Ouvrir(d, "Maintien")
        Assert.Equal("", f.txtLatDeg.Text)
        ' Switching to Lecture Auto reads the shown photo at once.
        f.mnuOptionsLectureAuto.PerformClick()
        Assert.True(f.mnuOptionsLectureAuto.Checked)
        Assert.Equal("48", f.txtLatDeg.Text)
        f.mnuOptionsTlocMutcAuto.PerformClick()
        Assert.False(f.mnuOptionsTlocMutcAuto.Checked)
        f.Close()
        ' Closing saves the option and the automatic offset flag.
        Assert.Equal("LecAuto", GetSetting("RwGpsExif", "GpsParams", "_Options"))
        Assert.Equal("False", GetSetting("RwGpsExif", "GpsParams", "_LmUAuto"))
        f = Demarrer()
        Assert.False(f.mnuOptionsTlocMutcAuto.Checked)
        Assert.Equal("48", f.txtLatDeg.Text)
        ' The waiting window from the start-up reading must be gone.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form), Function(x) TypeOf x Is RwGpsExif.FrmWait AndAlso x.Visible)
        f.Close()
    End Sub

    <Fact>
    Public Sub P11_OffsetAndDatum()
        Dim f = Ouvrir(Dossier())
        ' With the automatic offset off, the offset box takes a typed value through an input box.
        f.mnuOptionsTlocMutcAuto.PerformClick()
        Dialogues(Sub() Clic(f.bxtTLocMoinsUtC), Saisir("2"))
        Assert.Equal("2", f.bxtTLocMoinsUtC.Text)
        Dialogues(Sub() Clic(f.bxtMapDatum), Saisir("NTF"))
        Assert.Equal("NTF", f.bxtMapDatum.Text)
        f.Close()
        f = Demarrer()
        ' The typed offset is restored at the next start.
        Assert.Equal("2", f.bxtTLocMoinsUtC.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P12_SeeTags()
        Dim f = Ouvrir(Dossier())
        ' Each report opens one dialog, so msg follows the menu order: Exif, WinXP, Gps.
        Dim msg = Dialogues(Sub()
                                f.mnuTagsExif.PerformClick()
                                f.mnuTagsWinXP.PerformClick()
                                f.mnuTagsGps.PerformClick()
                            End Sub)
        Assert.Contains("TestMake", msg(0))
        Assert.Contains("Titre XP", msg(1))
        ' The GPS report shows the stored rationals.
        Assert.Contains("N 48 / 1 - 51/1 - 3024/100", msg(2))
        f.Close()
    End Sub

    <Fact>
    Public Sub P13_Conversions()
        Dim f = Ouvrir(Dossier())
        Dim msg = Dialogues(Sub() f.mnuConvLL_TO_UTM.PerformClick())
        ' The dialog's boxes are read by name: zone 31, north, and an easting starting with 44825.
        Assert.Contains("txtZone=31", msg.Single())
        Assert.Contains("cbNS=N", msg.Single())
        Assert.Contains("txtEst=44825", msg.Single())
        ' Cancel must leave the boxes as they were.
        Dialogues(Sub() f.mnuConvUTM_To_LL.PerformClick(), Repondre(DialogResult.Cancel))
        Assert.Equal("30,24", f.txtLatSec.Text)
        ' Sydney's UTM values must bring the boxes to a south latitude and a longitude of 151°.
        Dialogues(Sub() f.mnuConvUTM_To_LL.PerformClick(), Saisir("txtZone", "56", "cbNS", "S", "txtEst", "334900,6", "txtNord", "6252288,8"))
        Assert.Equal("Sud", f.cbLatRef.Text)
        Dim lon, lat, alt As Double
        ' ReadCoordFromBoxes reads the boxes back as numbers.
        f.ReadCoordFromBoxes(lon, lat, alt, "", "", "")
        Assert.Equal(-33.8568, lat, 4)
        Assert.Equal(151.2153, lon, 4)
        Assert.Equal("151", f.txtLonDeg.Text)
        f.Close()
    End Sub

    ''' <summary>
    ''' Aide hands the page beside the program to Process.Start, which passes it to xdg-open; Debian's
    ''' Mono 6.8 never reaches xdg-open for a document and throws, so the program says "Aide non
    ''' disponible" there. The page must exist at the path the program builds either way.
    ''' </summary>
    <Fact>
    Public Sub P14_HelpAndAbout()
        Dim bin As String = NewDir()
        Dim recu As String = Path.Combine(bin, "recu.txt")
        ' A fake xdg-open writes the path it receives to recu.txt. Placed first in PATH, it is
        ' found before the real one.
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > " & recu & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(bin, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim aide As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AideRw.htm")
        ' The help page must sit beside the test binaries in either case.
        Assert.Contains("Charger Dossier", File.ReadAllText(aide))
        Dim f = Ouvrir(Dossier())
        Dim msg = Dialogues(Sub()
                                f.mnuPtInterrogAide.PerformClick()
                                ' This gives the launched script time to write its file.
                                Threading.Thread.Sleep(500)
                            End Sub)
        If File.Exists(recu) Then
            Assert.Equal(aide, File.ReadAllText(recu).Trim())
        Else
            Assert.Contains("Aide non disponible", msg.Single())
        End If
        msg = Dialogues(Sub() f.mnuPtInterrogApropos.PerformClick())
        Assert.Contains("ApplicationTitle=RwGpsExif", msg.Single())
        ' The About box shows the assembly title and version.
        Assert.Contains("Version=Version 1.0.0.0", msg.Single())
        f.Close()
    End Sub

    <Fact>
    Public Sub P15_Selections()
        Dim f = Ouvrir(Dossier())
        f.mnuSélectionnerTout.PerformClick()
        Assert.Equal(2, f.ListImg.SelectedItems.Count)
        f.mnuSélectDésélectTout.PerformClick()
        Assert.Equal(0, f.ListImg.SelectedItems.Count)
        ' Removing all rows also clears the shown photo's boxes and path.
        f.mnuSélectSupprimerTout.PerformClick()
        Assert.Equal(0, f.ListImg.Items.Count)
        Assert.Equal("", f.txtLatDeg.Text)
        Assert.Equal("", f.txt_filepath.Text)
        ' The format menu must still work with an empty list.
        f.mnuFormatD6M0S0.PerformClick()
        Assert.Equal("D6M0S0", f.bxtFormat.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub P16_Preview()
        Dim f = Ouvrir(Dossier())
        ' With preview off, moving to the other photo loads no image.
        f.CkLoadImg.Checked = False
        Autre(f)
        Assert.Null(f.Pict.Image)
        f.CkLoadImg.Checked = True
        Autre(f)
        Assert.NotNull(f.Pict.Image)
        f.Close()
    End Sub

    <Fact>
    Public Sub P17_Quit()
        Dim f = Ouvrir(Dossier())
        f.mnuFichierQuitter.PerformClick()
        ' Quitter closes the window, which disposes it.
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub P18_TimeZoneHelpers()
        Dim tz As New RwGpsExif.claTimeZone
        ' The offset is returned in seconds.
        Assert.Equal(CLng(Offset * 3600), RwGpsExif.claTimeZone.GetTlocMoinsUtc())
        Dim t As New Date(2024, 5, 6, 10, 0, 4)
        Assert.Equal(t.AddHours(-Offset), tz.GetUtcTime(t))
        Assert.Equal(t.AddHours(Offset), tz.GetTimeHere(t))
        ' The time is taken to UTC, then to local time: 20:16:35 at -06:00 is 02:16:35 UTC on 1
        ' March, as 2007 is not a leap year.
        Assert.Equal(New Date(2007, 3, 1, 2, 16, 35).AddHours(Offset), tz.InternetTimeToVbLocalTime("2007-02-28T20:16:35-06:00"))
        Assert.Equal(New Date(2006, 3, 2, 21, 6, 28).AddHours(Offset), tz.InternetTimeToVbLocalTime("Thu, 2 Mar 2006 21:06:28 +0000"))
        ' -03:30 adds 3 h 30: 23:46:35 UTC.
        Assert.Equal(New Date(2007, 2, 28, 23, 46, 35).AddHours(Offset), tz.InternetTimeToVbLocalTime("2007-02-28T20:16:35-03:30"))
        ' +0530 subtracts 5 h 30: 15:36:28 UTC.
        Assert.Equal(New Date(2006, 3, 2, 15, 36, 28).AddHours(Offset), tz.InternetTimeToVbLocalTime("Thu, 2 Mar 2006 21:06:28 +0530"))
        ' A time without a zone is taken as UTC.
        Assert.Equal(New Date(2007, 2, 28, 20, 16, 35).AddHours(Offset), tz.InternetTimeToVbLocalTime("2007-02-28T20:16:35"))
        ' EST counts as -5 h: 02:06:28 UTC the next day.
        Assert.Equal(New Date(2006, 3, 3, 2, 6, 28).AddHours(Offset), tz.InternetTimeToVbLocalTime("Thu, 2 Mar 2006 21:06:28 EST"))
        ' SYSTEMTIME fields map one to one onto a Date, with no shift.
        Assert.Equal(New Date(2006, 3, 13, 21, 6, 28), tz.Conv_SYSTEMTIMEToDate(New RwGpsExif.claTimeZone.SYSTEMTIME With {.wYear = 2006, .wMonth = 3, .wDay = 13, .wHour = 21, .wMinute = 6, .wSecond = 28}))
    End Sub

End Class
