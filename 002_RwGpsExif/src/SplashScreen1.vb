''' <summary>
''' Boîte "A propos" : nom, version et copyright du programme, fermée par un clic ou une touche.
''' </summary>
Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ApplicationTitle.Text = My.Application.Info.Title
        Version.Text = "Version " & My.Application.Info.Version.ToString
        Copyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub Fermer(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, MyBase.KeyDown, ApplicationTitle.Click, Version.Click, Copyright.Click
        Me.Close()
    End Sub

End Class
