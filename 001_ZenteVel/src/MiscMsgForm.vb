''' <summary>
''' The license reminder CheckOnLicense shows for a trial, or for a license with few days left.
''' Nothing is passed in: it reads the license state modLMInterface holds.
''' </summary>
Public Class MiscMsgForm

    Private Sub MiscMsgForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CenterForm(Me)
        If LMLicense.TypeOfLicense = TrialLicense Then
            lblMessage.Text = "You are using a " & TypeOfLicense & " license." & vbCrLf & _
                              LMLicense.NumberDaysLeft & " day(s) are left in the trial period."
        Else
            lblMessage.Text = "Your " & TypeOfLicense & " license expires in " & _
                              LMLicense.NumberDaysLeft & " day(s)." & vbCrLf & _
                              "Please contact license@vendor.example to renew it."
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Close()
    End Sub

End Class
