''' <summary>
''' Fenêtre d'attente montrée pendant la lecture d'un dossier en Lecture Auto.
''' </summary>
Public Class FrmWait

End Class
