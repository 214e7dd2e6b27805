<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAEcrire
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

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ListCoord = New System.Windows.Forms.DataGridView()
        Me.BtValider = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.TCrdExifBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.Nomfichier = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Longitude = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Latitude = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Altitude = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HreExif = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.HreGpsLoc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Répertoire = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.ListCoord, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TCrdExifBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListCoord
        '
        Me.ListCoord.AllowUserToOrderColumns = True
        Me.ListCoord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListCoord.BackgroundColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ListCoord.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ListCoord.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Nomfichier, Me.Longitude, Me.Latitude, Me.Altitude, Me.gDate, Me.HreExif, Me.HreGpsLoc, Me.Répertoire})
        Me.ListCoord.Location = New System.Drawing.Point(3, 4)
        Me.ListCoord.Name = "ListCoord"
        Me.ListCoord.Size = New System.Drawing.Size(675, 248)
        Me.ListCoord.TabIndex = 0
        '
        'BtValider
        '
        Me.BtValider.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BtValider.BackColor = System.Drawing.SystemColors.Info
        Me.BtValider.Location = New System.Drawing.Point(341, 255)
        Me.BtValider.Name = "BtValider"
        Me.BtValider.Size = New System.Drawing.Size(264, 26)
        Me.BtValider.TabIndex = 1
        Me.BtValider.Text = "Valider"
        Me.BtValider.UseVisualStyleBackColor = False
        '
        'BtAnnuler
        '
        Me.BtAnnuler.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtAnnuler.BackColor = System.Drawing.SystemColors.Info
        Me.BtAnnuler.Location = New System.Drawing.Point(2, 255)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(264, 26)
        Me.BtAnnuler.TabIndex = 2
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'TCrdExifBindingSource
        '
        '
        'Nomfichier
        '
        Me.Nomfichier.HeaderText = "NomFichier"
        Me.Nomfichier.Name = "Nomfichier"
        '
        'Longitude
        '
        Me.Longitude.HeaderText = "Longitude"
        Me.Longitude.Name = "Longitude"
        '
        'Latitude
        '
        Me.Latitude.HeaderText = "Latitude"
        Me.Latitude.Name = "Latitude"
        '
        'Altitude
        '
        Me.Altitude.HeaderText = "Altitude"
        Me.Altitude.Name = "Altitude"
        '
        'gDate
        '
        Me.gDate.HeaderText = "Date-Loc"
        Me.gDate.Name = "gDate"
        '
        'HreExif
        '
        Me.HreExif.HeaderText = "Hre-Exif"
        Me.HreExif.Name = "HreExif"
        '
        'HreGpsLoc
        '
        Me.HreGpsLoc.HeaderText = "iGpsLoc"
        Me.HreGpsLoc.Name = "HreGpsLoc"
        '
        'Répertoire
        '
        Me.Répertoire.HeaderText = "Dossier"
        Me.Répertoire.Name = "Répertoire"
        '
        'frmAEcrire
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 283)
        Me.Controls.Add(Me.BtAnnuler)
        Me.Controls.Add(Me.BtValider)
        Me.Controls.Add(Me.ListCoord)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAEcrire"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "  Vérifiez les Coordonnées, Dates et Heures à écrire dans les photos ..."
        CType(Me.ListCoord, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TCrdExifBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TCrdExifBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ListCoord As System.Windows.Forms.DataGridView
    Friend WithEvents BtValider As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
    Friend WithEvents Nomfichier As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Longitude As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Latitude As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Altitude As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HreExif As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents HreGpsLoc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Répertoire As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
