''' <summary>
''' Shows the machine and USB key locking codes for a license request, lets the user choose one,
''' copies it to the clipboard and can open the vendor's request page with it. On load, LockingInfo
''' fills both text boxes. When only one code is found, the form selects it and calls rbCode_Click,
''' which enables the web button and selects the code text that cmdWeb_Click then appends to the
''' URL. Both closing buttons free the loaded libraries before closing, and free the RMS library
''' only when OS64Flag is False.
''' </summary>
Friend Class LicenseRequestForm
	
    Private Sub cmdWeb_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWeb.Click
        ' If neither option is checked, no page opens but the libraries are still freed and the
        ' form closes.
        ' Mono here hands no URL to the desktop's opener, so the opener (xdg-open) is started by name.
        If rbMachine.Checked Then
            ' The lock code is the text box's selected text, which rbCode_Click set to the whole
            ' box.
            Process.Start("xdg-open", "http://www.licensing-vendor.example/licensing/license-request-8.5?code_type=machine&lock_code=" & txtMachine.SelectedText)
        ElseIf rbUSB.Checked Then
            Process.Start("xdg-open", "http://www.licensing-vendor.example/licensing/license-request-8.5?code_type=usb&lock_code=" & txtUSB.SelectedText)
        End If

        FreeLibrary(hlSafeNetdll)
        If OS64Flag = False Then FreeLibrary(hlRMSdll)
        Me.Close()
    End Sub
    
    Private Sub LicenseRequestForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim lLockID As UInt32
        Dim strMachine As String
        Dim strUSB As String

        Initialize()

        ' If lsapiw32.dll cannot be loaded, its handle is freed and End stops the whole program,
        ' so the form is never shown.
        If LoadDLL("lsapiw32.dll", hlSafeNetdll, False) = False Then
            FreeLibrary(hlSafeNetdll)
            End
            FreeLibrary(hlRMSdll)
            End
            Exit Sub
        End If

        Try

            CenterForm(Me, False)
            lblErr1.Visible = False
            lblerr2.Visible = False

            txtMachine.Enabled = False
            txtUSB.Enabled = False
            rbMachine.Checked = False
            rbUSB.Checked = False
            ' Everything starts unchecked and disabled, and only a code that is found enables its
            ' own controls below.
            cmdWeb.Enabled = False

            strMachine = ""
            strMachine = LockingInfo(&H3010, lLockID)
            If strMachine = "" Then
                txtMachine.Enabled = False
                txtMachine.Text = "Error - Locking Code not found."
                rbMachine.Enabled = False
            Else
                ' The ID goes in hex before a dash, so an lLockID of 4112 gives "1010-" followed
                ' by the machine string.
                txtMachine.Text = Hex(lLockID) & "-" & strMachine
            End If

            strUSB = ""
            strUSB = LockingInfo(&H80, lLockID)
            If strUSB = "" Then
                txtUSB.Enabled = False
                txtUSB.Text = "Key not attached or Key Driver not installed."
                rbUSB.Enabled = False
            Else
				txtUSB.Text = "80-" & strUSB
            End If

            ' With neither code there is nothing to send, so the error labels take the web
            ' button's place.
            If strMachine = "" And strUSB = "" Then
                cmdWeb.Visible = False
                lblErr1.Visible = True
                lblerr2.Visible = True
                Exit Sub
            End If

            ' When exactly one code exists it is chosen automatically, and when both exist the
            ' user must click a radio button.
            If strMachine = "" Then
                rbUSB.Checked = True
                rbCode_Click(Me, New System.EventArgs)
            ElseIf strUSB = "" Then
                rbMachine.Checked = True
                rbCode_Click(Me, New System.EventArgs)
            End If

        Catch ex As Exception
            ' Any error during setup is shown, and then End terminates the program.
            MessageBox.Show(ex.Message, "License Request Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        FreeLibrary(hlSafeNetdll)
        ' This is the same cleanup as cmdWeb_Click, without opening a page.
        If OS64Flag = False Then FreeLibrary(hlRMSdll)
        Me.Close()
    End Sub

   
    Private Sub rbCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbMachine.Click, rbUSB.Click
        If rbMachine.Checked = True Then

            cmdWeb.Enabled = True
            txtMachine.Enabled = True
            txtUSB.Enabled = False
            ' Selecting the whole code matters because cmdWeb_Click sends SelectedText as the lock
            ' code.
            txtMachine.SelectAll()
            Clipboard.SetText(txtMachine.SelectedText)

        ElseIf rbUSB.Checked = True Then

            cmdWeb.Enabled = True
            txtMachine.Enabled = False
            txtUSB.SelectAll()
            txtUSB.Enabled = True
            Clipboard.SetText(txtUSB.SelectedText)
        End If
    End Sub

End Class
