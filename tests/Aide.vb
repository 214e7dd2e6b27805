<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Ce que les tests partagent : photos et traces faites dans un dossier temporaire, et un
''' minuteur qui répond aux dialogues modaux qu'un job ouvre.
''' </summary>
Friend Module Aide

    Friend Const Prive As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    Friend Sub Regler(ByVal cle As String, ByVal valeur As String)
        SaveSetting("RwGpsExif", "GpsParams", cle, valeur)
    End Sub

    Friend Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "gpsexif-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Friend Function Tag(ByVal id As Integer, ByVal type As Short, ByVal value As Byte()) As PropertyItem
        Dim pi As PropertyItem = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(PropertyItem)), PropertyItem)
        pi.Id = id
        pi.Type = type
        pi.Len = value.Length
        pi.Value = value
        Return pi
    End Function

    Friend Function Ascii(ByVal s As String) As Byte()
        Return Text.Encoding.ASCII.GetBytes(s & Chr(0))
    End Function

    ''' <summary>
    ''' A small JPEG with a little-endian EXIF block: Make, the original date dt ("" for none)
    ''' and the extra tags.
    ''' </summary>
    Friend Function Photo(ByVal dir As String, ByVal name As String, Optional ByVal dt As String = "2024:05:06 10:00:04", Optional ByVal extra As PropertyItem() = Nothing) As String
        Dim p As String = Path.Combine(dir, name)
        Dim plain As String = Path.GetTempFileName()
        Using b As New Bitmap(16, 12)
            b.Save(plain, ImageFormat.Jpeg)
        End Using
        Using b As New Bitmap(plain)
            b.SetPropertyItem(Tag(271, 2, Ascii("TestMake")))
            If dt <> "" Then b.SetPropertyItem(Tag(36867, 2, Ascii(dt)))
            For Each pi As PropertyItem In If(extra, New PropertyItem() {})
                b.SetPropertyItem(pi)
            Next
            b.Save(p, ImageFormat.Jpeg)
        End Using
        File.Delete(plain)
        Return p
    End Function

    Friend Function Rats(ByVal ParamArray v() As Integer) As Byte()
        Dim b As New List(Of Byte)
        For Each x As Integer In v
            b.AddRange(BitConverter.GetBytes(x))
        Next
        Return b.ToArray()
    End Function

    ''' <summary>
    ''' a.jpg at 48°51'30,24" N, 2°17'40,20" E, 35,5 m, GPS time 08:00:04, with an XP title;
    ''' b.jpg with no position; both taken 2024:05:06 10:00:04.
    ''' </summary>
    Friend Function Dossier() As String
        Dim d As String = NewDir()
        Photo(d, "a.jpg", extra:={Tag(1, 2, Ascii("N")), Tag(2, 5, Rats(48, 1, 51, 1, 3024, 100)), Tag(3, 2, Ascii("E")),
            Tag(4, 5, Rats(2, 1, 17, 1, 4020, 100)), Tag(5, 1, {0}), Tag(6, 5, Rats(3550, 100)), Tag(7, 5, Rats(8, 1, 0, 1, 4, 1)),
            Tag(40091, 1, Text.Encoding.Unicode.GetBytes("Titre XP" & Chr(0)))})
        Photo(d, "b.jpg")
        Return d
    End Function

    ''' <summary>
    ''' The program started on the photo name of folder d with the option opt.
    ''' </summary>
    Friend Function Ouvrir(ByVal d As String, Optional ByVal opt As String = "LecAuto", Optional ByVal name As String = "a.jpg") As RwGpsExif.frmEXIF
        Regler("FmtRw", "D0M0S2")
        Regler("_Options", opt)
        Regler("_LmUAuto", "True")
        Regler("_MapDatum", "WGS84")
        Regler("_filepath", Path.Combine(d, name))
        Return Demarrer()
    End Function

    ''' <summary>
    ''' Position, altitude, GPS and original dates of a photo, read by a fresh Coord.
    ''' </summary>
    Friend Function Lire(ByVal p As String) As Object()
        Dim c As New GpsExif.Coord
        Dim lon, lat, alt As Double
        Dim g As String = "", x As String = "", fmt As String = ""
        c.Read(p, lon, lat, alt, g, x, fmt)
        Dim datum As String = c.ReadMapDatum()
        c.Close()
        Return New Object() {Math.Round(lon, 5), Math.Round(lat, 5), Math.Round(alt, 2), g, x, fmt, datum}
    End Function

    ''' <summary>
    ''' Runs act while a timer answers each modal dialog that opens: the i-th dialog gets
    ''' answers(i), the last answer serves those after it. Returns the dialogs' texts.
    ''' </summary>
    Friend Function Dialogues(ByVal act As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim done As New HashSet(Of Form)
        If answers.Length = 0 Then answers = {Repondre(DialogResult.OK)}
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.Modal AndAlso f.Visible AndAlso Not done.Contains(f) Then
                                           done.Add(f)
                                           seen.Add(Texte(f))
                                           answers(Math.Min(seen.Count, answers.Length) - 1)(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            act()
        End Using
        Return seen
    End Function

    Friend Function Repondre(ByVal r As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = r
    End Function

    ''' <summary>
    ''' Fills the dialog's text boxes by name (InputBox: its only box, any name) and confirms.
    ''' </summary>
    Friend Function Saisir(ByVal ParamArray nameValues() As String) As Action(Of Form)
        Return Sub(f)
                   For Each c As Control In Tous(f)
                       Dim i As Integer = Array.IndexOf(nameValues, c.Name)
                       If TypeOf c Is TextBox OrElse TypeOf c Is ComboBox Then
                           If i >= 0 AndAlso i Mod 2 = 0 Then c.Text = nameValues(i + 1)
                           If nameValues.Length = 1 AndAlso TypeOf c Is TextBox Then c.Text = nameValues(0)
                       End If
                   Next
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>
    ''' Chooses path in a file or folder dialog and confirms.
    ''' </summary>
    Friend Function Choisir(ByVal chemin As String) As Action(Of Form)
        Return Sub(f)
                   Dim dlg As Object = f.GetType().GetField("owner", Prive).GetValue(f)
                   If TypeOf dlg Is FolderBrowserDialog Then
                       CType(dlg, FolderBrowserDialog).SelectedPath = chemin
                       f.DialogResult = DialogResult.OK
                   Else
                       CType(GetType(FileDialog).GetField("fileNameComboBox", Prive).GetValue(dlg), ComboBox).Text = chemin
                       CType(GetType(FileDialog).GetField("openSaveButton", Prive).GetValue(dlg), Button).PerformClick()
                   End If
               End Sub
    End Function

    Friend Function Ligne(ByVal f As RwGpsExif.frmEXIF, ByVal nom As String) As ListViewItem
        Return f.ListImg.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = nom)
    End Function

    ''' <summary>
    ''' Of two photos, the arrow that leads from the one shown to the other.
    ''' </summary>
    Friend Sub Autre(ByVal f As RwGpsExif.frmEXIF)
        If f.ListImg.SelectedIndices(0) = 0 Then f.BtImgSuivante.PerformClick() Else f.BtImgPrécédente.PerformClick()
    End Sub

    Friend Function Cliquer(ByVal bouton As String) As Action(Of Form)
        Return Sub(f) CType(f.Controls(bouton), Button).PerformClick()
    End Function

    Friend Function Tous(ByVal c As Control) As List(Of Control)
        Dim l As New List(Of Control)
        For Each x As Control In c.Controls
            l.Add(x)
            l.AddRange(Tous(x))
        Next
        Return l
    End Function

    Friend Function Texte(ByVal f As Form) As String
        Dim s As String = f.Text
        Dim fi = f.GetType().GetField("msgbox_text", Prive)
        If fi IsNot Nothing Then s &= vbLf & CStr(fi.GetValue(f))
        For Each c As Control In Tous(f)
            s &= vbLf & c.Name & "=" & c.Text
        Next
        Return s
    End Function

    ''' <summary>
    ''' The main window as the program starts it: Load, then Shown.
    ''' </summary>
    Friend Function Demarrer() As RwGpsExif.frmEXIF
        Dim f As New RwGpsExif.frmEXIF
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Friend Sub Clic(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", Prive).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Opens a menu as the user does, which raises its Popup event.
    ''' </summary>
    Friend Sub Deplier(ByVal m As MenuItem)
        GetType(MenuItem).GetMethod("OnPopup", Prive).Invoke(m, {EventArgs.Empty})
    End Sub

End Module
