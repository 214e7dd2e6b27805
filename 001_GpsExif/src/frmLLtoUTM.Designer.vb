<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLLtoUTM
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
        Me.LbZone = New System.Windows.Forms.Label()
        Me.LbEst = New System.Windows.Forms.Label()
        Me.LbNord = New System.Windows.Forms.Label()
        Me.LbLon = New System.Windows.Forms.Label()
        Me.LbLat = New System.Windows.Forms.Label()
        Me.txtZone = New System.Windows.Forms.TextBox()
        Me.txtEst = New System.Windows.Forms.TextBox()
        Me.txtNord = New System.Windows.Forms.TextBox()
        Me.txtLon = New System.Windows.Forms.TextBox()
        Me.txtLat = New System.Windows.Forms.TextBox()
        Me.cbNS = New System.Windows.Forms.ComboBox()
        Me.BtOK = New System.Windows.Forms.Button()
        Me.BtAnnuler = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LbZone
        '
        Me.LbZone.Location = New System.Drawing.Point(12, 15)
        Me.LbZone.Name = "LbZone"
        Me.LbZone.Size = New System.Drawing.Size(70, 13)
        Me.LbZone.Text = "Zone"
        '
        'txtZone
        '
        Me.txtZone.Location = New System.Drawing.Point(88, 12)
        Me.txtZone.Name = "txtZone"
        Me.txtZone.Size = New System.Drawing.Size(60, 20)
        Me.txtZone.TabIndex = 0
        '
        'LbEst
        '
        Me.LbEst.Location = New System.Drawing.Point(12, 43)
        Me.LbEst.Name = "LbEst"
        Me.LbEst.Size = New System.Drawing.Size(70, 13)
        Me.LbEst.Text = "Est (m)"
        '
        'txtEst
        '
        Me.txtEst.Location = New System.Drawing.Point(88, 40)
        Me.txtEst.Name = "txtEst"
        Me.txtEst.Size = New System.Drawing.Size(120, 20)
        Me.txtEst.TabIndex = 2
        '
        'LbNord
        '
        Me.LbNord.Location = New System.Drawing.Point(12, 71)
        Me.LbNord.Name = "LbNord"
        Me.LbNord.Size = New System.Drawing.Size(70, 13)
        Me.LbNord.Text = "Nord (m)"
        '
        'txtNord
        '
        Me.txtNord.Location = New System.Drawing.Point(88, 68)
        Me.txtNord.Name = "txtNord"
        Me.txtNord.Size = New System.Drawing.Size(120, 20)
        Me.txtNord.TabIndex = 3
        '
        'LbLon
        '
        Me.LbLon.Location = New System.Drawing.Point(12, 99)
        Me.LbLon.Name = "LbLon"
        Me.LbLon.Size = New System.Drawing.Size(70, 13)
        Me.LbLon.Text = "Longitude"
        '
        'txtLon
        '
        Me.txtLon.Location = New System.Drawing.Point(88, 96)
        Me.txtLon.Name = "txtLon"
        Me.txtLon.Size = New System.Drawing.Size(120, 20)
        Me.txtLon.TabIndex = 4
        '
        'LbLat
        '
        Me.LbLat.Location = New System.Drawing.Point(12, 127)
        Me.LbLat.Name = "LbLat"
        Me.LbLat.Size = New System.Drawing.Size(70, 13)
        Me.LbLat.Text = "Latitude"
        '
        'txtLat
        '
        Me.txtLat.Location = New System.Drawing.Point(88, 124)
        Me.txtLat.Name = "txtLat"
        Me.txtLat.Size = New System.Drawing.Size(120, 20)
        Me.txtLat.TabIndex = 5
        '
        'cbNS
        '
        Me.cbNS.Items.AddRange(New Object() {"N", "S"})
        Me.cbNS.Location = New System.Drawing.Point(154, 12)
        Me.cbNS.Name = "cbNS"
        Me.cbNS.Size = New System.Drawing.Size(54, 21)
        Me.cbNS.TabIndex = 1
        '
        'BtOK
        '
        Me.BtOK.BackColor = System.Drawing.SystemColors.Info
        Me.BtOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtOK.Location = New System.Drawing.Point(12, 154)
        Me.BtOK.Name = "BtOK"
        Me.BtOK.Size = New System.Drawing.Size(94, 26)
        Me.BtOK.TabIndex = 6
        Me.BtOK.Text = "OK"
        Me.BtOK.UseVisualStyleBackColor = False
        '
        'BtAnnuler
        '
        Me.BtAnnuler.BackColor = System.Drawing.SystemColors.Info
        Me.BtAnnuler.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtAnnuler.Location = New System.Drawing.Point(114, 154)
        Me.BtAnnuler.Name = "BtAnnuler"
        Me.BtAnnuler.Size = New System.Drawing.Size(94, 26)
        Me.BtAnnuler.TabIndex = 7
        Me.BtAnnuler.Text = "Annuler"
        Me.BtAnnuler.UseVisualStyleBackColor = False
        '
        'frmLLtoUTM
        '
        Me.AcceptButton = Me.BtOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.BtAnnuler
        Me.ClientSize = New System.Drawing.Size(222, 192)
        Me.Controls.Add(Me.LbZone)
        Me.Controls.Add(Me.LbEst)
        Me.Controls.Add(Me.LbNord)
        Me.Controls.Add(Me.LbLon)
        Me.Controls.Add(Me.LbLat)
        Me.Controls.Add(Me.txtZone)
        Me.Controls.Add(Me.txtEst)
        Me.Controls.Add(Me.txtNord)
        Me.Controls.Add(Me.txtLon)
        Me.Controls.Add(Me.txtLat)
        Me.Controls.Add(Me.cbNS)
        Me.Controls.Add(Me.BtOK)
        Me.Controls.Add(Me.BtAnnuler)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLLtoUTM"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "  Conversion UTM"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LbZone As System.Windows.Forms.Label
    Friend WithEvents LbEst As System.Windows.Forms.Label
    Friend WithEvents LbNord As System.Windows.Forms.Label
    Friend WithEvents LbLon As System.Windows.Forms.Label
    Friend WithEvents LbLat As System.Windows.Forms.Label
    Friend WithEvents txtZone As System.Windows.Forms.TextBox
    Friend WithEvents txtEst As System.Windows.Forms.TextBox
    Friend WithEvents txtNord As System.Windows.Forms.TextBox
    Friend WithEvents txtLon As System.Windows.Forms.TextBox
    Friend WithEvents txtLat As System.Windows.Forms.TextBox
    Friend WithEvents cbNS As System.Windows.Forms.ComboBox
    Friend WithEvents BtOK As System.Windows.Forms.Button
    Friend WithEvents BtAnnuler As System.Windows.Forms.Button
End Class
