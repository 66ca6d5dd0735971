''' <summary>
''' A splash form that fills in the application title and a version line on load, so version 1.0
''' shows " Version 1.0" with its leading space, and closes itself when the form, the title or the
''' version label is clicked.
''' </summary>
Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ApplicationTitle.Text = My.Application.Info.Title
        Version.Text = String.Format(" Version {0}.{1:0}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor)
    End Sub

    Private Sub SplashScreen1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click, ApplicationTitle.Click, Version.Click
        Me.Close()
    End Sub

End Class
