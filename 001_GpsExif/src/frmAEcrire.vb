Option Compare Text

Friend Class frmAEcrire
    Dim _nLgn As Integer


    Private Sub frmAEcrire_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Closing with the window box leaves the batch cancelled.
        Coord._OkBatch = False ' Annulation par défaut
        CreTab()
    End Sub
    Private Sub BtValider_Click(sender As Object, e As EventArgs) Handles BtValider.Click
        ' Edits are copied back before the batch is confirmed.
        concat()
        Coord._OkBatch = True
        Me.Close()
    End Sub

    Private Sub BtAnnuler_Click(sender As Object, e As EventArgs) Handles BtAnnuler.Click
        Coord._OkBatch = False
        Me.Close()
    End Sub

    Public Sub CreTab()
        ' Chargement de la table
        Dim i, j As Integer
        Dim ParmColW As String
        Dim LgnCol(), ColW() As String

        ' On remplit les rangées de la table
        For i = 0 To UBound(Coord._WriteArray)
            ' The " ; " separator must match the Join in concat so each entry keeps its format
            ' after editing.
            LgnCol = Split(Coord._WriteArray(i), " ; ")
            ListCoord.Rows.Add(LgnCol)
        Next ' i
        ' After the loop i is UBound + 1, the row count: three entries end with i = 3.
        _nLgn = i ' Nombre réel de lignes

        ' On ajuste les largeurs des colonnes avant l'affichage
        Const ParmColWDef As String = "205,69,69,50,64,53,53,210"
        ParmColW = GetSetting("JzGpsExif", "GpsParams", "ColumnsWidth", ParmColWDef)
        ParmColW = ParmColWDef
        ColW = Split(ParmColW, ",")
        For j = 0 To 7 ' 0 à 7 : 8 colonnes
            ListCoord.Columns(j).Width = CInt(ColW(j))
        Next ' j
        ListCoord.RowHeadersVisible = False ' Supprime la colonne nb rangées
        ListCoord.RowHeadersWidth = 4 ' Les rapproche des données
    End Sub

    Private Sub concat()
        Dim TabVar() As String
        Dim eColVar, eLigne As Integer
        '
        ' Concaténation des items dans les cellules: 
        ' lecture et écriture dans la table  DateGridView
        TabVar = Nothing
        For eLigne = 0 To _nLgn - 1
            ReDim TabVar(7) ' Nombre réel de colonnes (cellules)
            For eColVar = 0 To 7
                Try
                    ' An empty cell has no Value and throws here, so its slot stays Nothing and
                    ' Join writes it as empty.
                    TabVar(eColVar) = ListCoord.Rows(eLigne).Cells(eColVar).Value.ToString
                Catch
                    ' Do Nothing
                End Try
            Next ' eColVar
            Try
                ' Ecriture des données
                Coord._WriteArray(eLigne) = Join(TabVar, " ; ")
                TabVar = Nothing
            Catch
                Exit For
            End Try
        Next ' eLigne

    End Sub

    Private Sub frmAEcrire_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        '----- Pour concurrencer la forme du formulaire
        Me.Height = 315
        ' A form 690 wide gives two 339-pixel buttons.
        BtAnnuler.Width = (Me.Width \ 2) - 6
        BtValider.Left = BtAnnuler.Left + BtAnnuler.Width + 1
        BtValider.Width = BtAnnuler.Width
    End Sub

End Class
