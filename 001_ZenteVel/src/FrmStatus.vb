' Shows a status dialog and, once it is on screen, runs one data transfer for the Revit model. The
' caller sets mDoingImport, mUpdateEtabsModel, mElements and m_AutodeskModel before showing the
' form. Load picks the title from those flags and disables OK, and Shown runs the transfer and
' then enables OK. OK and Cancel record the outcome in the cancel flag before closing.
Imports Autodesk.Revit.DB

Friend Class FrmStatus
	Inherits Form

	Private Shared m_vb6FormDefInstance As FrmStatus
	Private Shared m_InitializingDefInstance As Boolean

	Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			' DefInstance raises this flag while it constructs, so the instance it builds
			' registers itself as the default.
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly().EntryPoint.DeclaringType Is Me.GetType() Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Public Shared Property DefInstance() As FrmStatus
		Get
			' A closed form is disposed and cannot be shown again, so a fresh instance replaces
			' it.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New FrmStatus()
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As FrmStatus)
			m_vb6FormDefInstance = Value
		End Set
	End Property

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		FormCancelled = True
		Close()
	End Sub
	
	Private Sub FrmStatus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		CenterForm(Me)
		Refresh()
		lstActivity.Items.Clear()


        ' When neither flag is set, the export title is used; the update mode keeps the title its
        ' caller set.
        If Not mDoingImport Then
            ' The update command sets its own title before showing the form.
            If Not mUpdateEtabsModel Then Text = "Exporting to Create New ETABS SAFE or SAP2000 Model"

        Else
            Text = "Updating Existing Revit Structure Project From ETABS SAFE or SAP2000"
        End If
		' OK stays disabled until the transfer in Shown completes.
		cmdOK.Enabled = False
			
	End Sub
		
	
	Friend mDoingImport As Boolean
    Friend mUpdateEtabsModel As Boolean


    Friend mElements As ICollection(Of ElementId)
    Friend m_AutodeskModel As S_AutoDeskModel
    ''' <summary>
    ''' Shown fires after the form is first displayed, so the dialog is visible while the transfer
    ''' runs.
    ''' </summary>
    Private Sub FrmStatus_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'get activity from the revit
        If mDoingImport Then


            UpDateDataToRevitApplication(m_AutodeskModel)
        Else

			FillDataFromRevitApplication(m_AutodeskModel, mElements, mUpdateEtabsModel)
        End If
        cmdOK.Enabled = True
    End Sub

		Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
			' Clearing the flag tells the caller the user accepted the result.
			FormCancelled = False
			Close()
		End Sub
	
	Private Sub cmdCancel_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		SetFormCancelled(True)
		Close()
	End Sub

		
End Class
