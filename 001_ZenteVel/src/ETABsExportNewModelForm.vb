''' <summary>
''' Modeless progress form for the import that creates a new Revit Structure project.
''' The import routines write each step to lbl and refresh the form themselves.
''' </summary>
Friend Class ETABsExportNewModelForm
    Inherits Form

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub ETABsExportNewModelForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
    End Sub

End Class
