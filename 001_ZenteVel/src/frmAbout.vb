''' <summary>
''' The About box LoadAboutForm shows: the add-in's name, version and copyright from its assembly.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        'The add-in's own assembly: My.Application.Info describes the host program
        With New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Me.GetType.Assembly)
            Text = "About " & .Title
            lblTitle.Text = .Title
            lblVersion.Text = "Version " & .Version.ToString
            lblCopyright.Text = .Copyright
        End With
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Close()
    End Sub

End Class
