''' <summary>
''' Shows the application title and version in lblProgramma when the form loads.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblProgramma.Text = My.Application.Info.Title & " " & My.Application.Info.Version.ToString
    End Sub
End Class
