' Status dialog that runs a transfer between the Revit project and an ETABS or SAP2000 model once
' it is shown. The caller sets mDoingImport, mUpdateEtabsModel and mElements before showing it.
' Load picks the caption from these flags and disables OK. Shown then runs either the import or
' the export routine synchronously and re-enables OK. OK clears FormCancelled and Cancel calls
' SetFormCancelled(True), each then closing the form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Autodesk
Imports Autodesk.Revit.Creation
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Friend Class FrmStatus
	Inherits System.Windows.Forms.Form

#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As FrmStatus
	Private Shared m_InitializingDefInstance As Boolean
	''' <summary>
	''' Creates a new form when none exists or the previous one was disposed, so a closed dialog is
	''' never handed out again.
	''' </summary>
	Public Shared Property DefInstance() As FrmStatus
		Get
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
#End Region

	''' <summary>
	''' Must be set before the form loads; true selects the import path in both Load and Shown.
	''' </summary>
	Friend mDoingImport As Boolean
	Friend mUpdateEtabsModel As Boolean
	Friend mElements As ICollection(Of Autodesk.Revit.DB.ElementId)

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        FormCancelled = True
        Me.Close()

    End Sub


    Private Sub FrmStatus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        CenterForm(Me)
        Me.Refresh()
        lstActivity.Items.Clear()
        If (Not mDoingImport) Then
            If (mUpdateEtabsModel) Then
                Me.Text = "Exporting to Update Existing ETABS Model"
            Else
                Me.Text = "Exporting to Create New ETABS or SAP2000 Model"
            End If
        Else
            Me.Text = "Updating Existing Revit Structure Project From ETABS"
        End If

        ' Stays disabled so the user cannot accept before the Shown handler has finished the
        ' transfer.
        Me.cmdOK.Enabled = False


    End Sub

    Private Sub FrmStatus_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        If (mDoingImport) Then
            modImport.UpDateDataToRevitApplication()
        Else
            modExport.FillDataFromRevitApplication(mElements, mUpdateEtabsModel)
        End If
        Me.cmdOK.Enabled = True
        Return
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        FormCancelled = False
        Close()

    End Sub

    Private Sub cmdCancel_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        SetFormCancelled(True)
        Close()
    End Sub
End Class
