' Connects the contact profile screen to its linked sub-screens. Clickable labels and handlers
' open modal forms for appointments, tasks, linked contacts, notes, documents and calls, and each
' form is given the table, column names and contact OID to filter on. When a form closes, the
' handler refreshes the count shown on the matching menu item and label. Other handlers edit
' options, categories, personal groups or the Pocket Outlook contact, send mail, or open a stock
' quote in the browser. Every btn handler first calls RequestProcessesStop and exits when it
' returns True, and the selected contact is always taken from the shared field lSelItemOID.
Option Strict Off
Option Explicit On

Imports InTheHand.PocketOutlook
Imports InTheHand.Data.Adoce

Partial Public Class frmProfile
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Creates the six clsLabel instances and hands each to SetupLabel with its counterpart
    ''' control. lblclick later routes clicks by the label's text prefix, and the view handlers
    ''' below copy menu text such as "Notes: 2" into these labels, which keeps that prefix intact.
    ''' </summary>
    Private Sub InitLabels()

        ' Set up label properties
        lblAppoint = New clsLabel
        SetupLabel(lblAppoint, _lblAppoints)
        lblTask = New clsLabel
        SetupLabel(lblTask, _lblTasks)
        lblContact = New clsLabel
        SetupLabel(lblContact, _lblContacts)
        lblNote = New clsLabel
        SetupLabel(lblNote, _lblNotes)
        lblDoc = New clsLabel
        SetupLabel(lblDoc, _lblDocs)
        lblCall = New clsLabel
        SetupLabel(lblCall, _lblCalls)

    End Sub

    ''' <summary>
    ''' True marks the label while its screen is open, with a yellow background and a border. False
    ''' restores clrEditable2 and removes the border. The text stays blue in both states.
    ''' </summary>
    Private Sub HiliteLabel(ByRef lbl As clsLabel, ByVal bHilite As Boolean)
        ' Set label properties if user clicks on it
        If bHilite Then
            lbl.BackColor = Color.Yellow
            lbl.ForeColor = Color.Blue
            lbl.BorderStyle = BorderStyle.FixedSingle
        Else
            lbl.BackColor = clrEditable2
            lbl.ForeColor = Color.Blue
            lbl.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' The sender is cast to clsLabel, which Option Strict Off allows implicitly. A sender of
    ''' another type makes the cast throw, and the catch turns that into a message box.
    ''' </summary>
    Private Sub lblclick(ByVal lbl As Object, ByVal e As System.EventArgs)
        Try
            Dim mylbl As clsLabel = lbl

            HiliteLabel(mylbl, True)
            ' Temporary workaround
            Application.DoEvents()

            ' Picks the screen from the label's text prefix, so a label showing "Tasks: 3" opens
            ' the tasks form. Text matching none of the six prefixes only highlights and
            ' unhighlights the label.
            If mylbl.Text.StartsWith("Appointments") Then
                btnViewAppoints_Click()
            ElseIf mylbl.Text.StartsWith("Tasks") Then
                btnViewTasks_Click()
            ElseIf mylbl.Text.StartsWith("Contacts") Then
                btnViewContacts_Click()
            ElseIf mylbl.Text.StartsWith("Notes") Then
                btnViewNotes_Click()
            ElseIf mylbl.Text.StartsWith("Documents") Then
                btnViewDocs_Click()
            ElseIf mylbl.Text.StartsWith("Calls") Then
                btnViewCalls_Click()
            End If

            ' Runs only after the chosen handler returns. Because those handlers show modal
            ' dialogs, the highlight stays on for as long as the linked screen is open.
            HiliteLabel(mylbl, False)
            ' Temporary workaround
            Application.DoEvents()

            mylbl = Nothing
        Catch ex As Exception
            MsgBox("Error showing screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the options dialog. Afterwards it clears bInitedTab1 and calls RefreshForm(True), so
    ''' the first tab is rebuilt with the new settings.
    ''' </summary>
    Private Sub btnEditOptions_Click()
        ' Edit app options
        Dim oForm As frmOptions
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            ' The active window is captured before the modal dialog and restored as foreground and
            ' active window afterwards. The same pattern appears in each dialog handler; the
            ' return value in lret is not used.
            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmOptions
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            bInitedTab1 = False
            RefreshForm(True)

        Catch ex As Exception
            MsgBox("Error showing options: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Commits pending detail edits first, then reads the selected detail key. "Categories" opens
    ''' the category picker and writes the contact's updated categories back into the list row.
    ''' "PersonalGroup" opens frmEditGroups. Any other key restores txtDetails to sOldValue and
    ''' saves it again.
    ''' </summary>
    Private Sub btnEditGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEditGroups.Click
        ' Edit groups form
        Dim oForm2 As frmCategories
        Dim oForm As frmEditGroups
        Dim lhWnd As IntPtr
        Dim lret As Integer
        Dim oContact As Contact
        Dim lvi As ListViewItem
        Dim sCategories As String
        Dim sCompany As String

        Try
            If RequestProcessesStop() Then Exit Sub

            SaveDetailText()
            sSelDetail = GetSelectedLVIKey(lstDetails)
            ' With no row selected in lstDetails, the handler exits and nothing is opened.
            If sSelDetail Is Nothing Then Exit Sub

            If sSelDetail = "Categories" Then
                lhWnd = clsSysAPI.GetActiveWindow()
                oForm2 = New frmCategories
                oForm2.ShowDialog()
                oForm2.Dispose()
                oForm2 = Nothing
                lret = clsSysAPI.SetForegroundWindow(lhWnd)
                clsSysAPI.SetActiveWindow(lhWnd)
                oContact = Nothing
                Try
                    lvi = GetSelectedLVI(lstDetails)
                    If Not lvi Is Nothing Then
                        ' The contact is fetched again by OID after the picker closes, so the
                        ' second column of the row shows the categories as they are now stored.
                        oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                        lvi.SubItems(1).Text = oContact.Categories
                        If bSelItemCompany Then
                            sCompany = oContact.CompanyName
                            sCategories = oContact.Categories
                            ' The contact is disposed and cleared before the categories are
                            ' propagated to every contact of this company. Clearing it keeps the
                            ' Finally block from disposing it a second time.
                            oContact.Dispose()
                            oContact = Nothing
                            SetCompanyCategoriesForAllContacts(sCompany, sCategories)
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error getting contact categories: " & ex.Message)
                Finally
                    ' Disposes the contact only when an exception left it open.
                    If Not oContact Is Nothing Then
                        oContact.Dispose()
                    End If
                    oContact = Nothing
                End Try
            ElseIf sSelDetail = "PersonalGroup" Then
                lhWnd = clsSysAPI.GetActiveWindow()
                oForm = New frmEditGroups(False)
                oForm.ShowDialog()
                oForm.Dispose()
                oForm = Nothing
                lret = clsSysAPI.SetForegroundWindow(lhWnd)
                clsSysAPI.SetActiveWindow(lhWnd)
            Else
                ' Revert to old value
                txtDetails.Text = sOldValue
                bUpdated = True
                SaveDetailText()
            End If

            ' Reached by all three branches once a row is selected, so the detail editor is
            ' refreshed from the current selection.
            SetDetailText()
        Catch ex As Exception
            MsgBox("Error editing groups: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the native contact editor through Display, then reloads the contact by OID to pick up
    ''' the user's edits. The company name is captured before the editor opens so that a rename can
    ''' be detected afterwards. Finally it clears bInitedTab1 and calls RefreshForm(False).
    ''' </summary>
    Private Sub btnPersonalData_Click()
        ' Edit core contact info form
        Dim lhWnd As IntPtr
        Dim lret As Integer
        Dim sCompany As String
        Dim sCompNew As String
        Dim oContact As Contact

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oContact = Nothing
            Try
                oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                sCompany = oContact.CompanyName
                oContact.Display()
                oContact.Dispose()
                oContact = Nothing
                lret = clsSysAPI.SetForegroundWindow(lhWnd)
                clsSysAPI.SetActiveWindow(lhWnd)

                ' For a company entry, the first and last names are blanked and FileAs is set to
                ' the company name. If the name changed, for example from "Acme" to "Acme Ltd",
                ' ChangeCompanyForAllContacts("Acme", "Acme Ltd") carries the change to the other
                ' contacts.
                If bSelItemCompany Then
                    oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                    oContact.FirstName = ""
                    oContact.LastName = ""
                    oContact.FileAs = oContact.CompanyName
                    sCompNew = oContact.CompanyName
                    oContact.Save()
                    oContact.Dispose()
                    oContact = Nothing
                    If Not sCompany = sCompNew Then
                        ChangeCompanyForAllContacts(sCompany, sCompNew)
                    End If
                End If
            Catch ex As Exception
                MsgBox("Error finding contact " & lSelItemOID & ": " & ex.Message)
            Finally
                If Not oContact Is Nothing Then
                    oContact.Dispose()
                End If
                oContact = Nothing
            End Try

            bInitedTab1 = False
            RefreshForm(False)
        Catch ex As Exception
            MsgBox("Error showing full details: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Uses only the primary address, Email1Address. When it is empty, the handler shows an error
    ''' and exits; Exit Sub inside the inner Try still runs its Finally, which disposes the contact.
    ''' </summary>
    Private Sub btnSendMail_Click()
        ' Send mail
        Dim oContact As Contact
        Dim sEmailAddress As Object
        Dim sTemp As String
        Try
            If RequestProcessesStop() Then Exit Sub

            oContact = Nothing
            Try
                oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                If oContact.Email1Address = "" Then
                    sTemp = GetContactName(oContact) & " doesn't have primary e-mail address!"
                    ShowError(sTemp)
                    Exit Sub
                End If
                ' The address is copied and the contact disposed before SendNewMail runs.
                ' Afterwards the profile form is brought back to the front.
                sEmailAddress = oContact.Email1Address
                oContact.Dispose()
                oContact = Nothing
                SendNewMail(sEmailAddress)
                Me.BringToFront()
            Catch ex As Exception
                MsgBox("Error sending mail: " & ex.Message)
            Finally
                If Not oContact Is Nothing Then
                    oContact.Dispose()
                End If
                oContact = Nothing
            End Try
        Catch ex As Exception
            MsgBox("Error sending mail: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' frmViewAppoints is given its whole configuration here: the query filtered on this contact,
    ''' the link table, its ID, key, role, status and parent column names, and the parent value
    ''' lSelItemOID. ResetInited is called before these fields are set.
    ''' </summary>
    Private Sub btnViewAppoints_Click()
        ' View appointments form
        Dim oForm As frmViewAppoints
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewAppoints
            oForm.ResetInited()
            oForm.sAppointSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID
            oForm.sAppointTable = "APPOINTS_CONTACTS"
            oForm.sAppointFldID = "AC_APPOINT_ID"
            oForm.sAppointFldPK = "AC_ID"
            oForm.sAppointFldRole = "AC_ROLE"
            oForm.sAppointFldStatus = "AC_STATUS"
            oForm.sAppointFldParent = "AC_CONTACT_ID"
            oForm.lAppointValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            ' Recounts with the same query used by the form. If four rows are linked, the text
            ' becomes "Appointments: 4", and the label copies the menu text so its prefix still
            ' matches lblclick.
            mnuAppoints.Text = "Appointments: " & AdoGetRowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID)
            lblAppoint.Text = mnuAppoints.Text

        Catch ex As Exception
            MsgBox("Error showing appointments: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Configures frmViewCalls from the CONTACT_CALLS columns filtered by CC_CONTACT_ID, then
    ''' recounts the rows and copies the "Calls: n" text from the menu to the label.
    ''' </summary>
    Private Sub btnViewCalls_Click()
        ' View calls form
        Dim oForm As frmViewCalls
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewCalls
            oForm.ResetInited()
            oForm.sCallSQL = "SELECT * FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID
            oForm.sCallTable = "CONTACT_CALLS"
            oForm.sCallFldID = "CC_ID"
            oForm.sCallFldSubject = "CC_SUBJECT"
            oForm.sCallFldDate = "CC_DATE"
            oForm.sCallFldNote = "CC_DETAILS"
            oForm.sCallFldFile = "CC_FILE"
            oForm.sCallFldOpen = "CC_OPEN"
            oForm.sCallFldParent = "CC_CONTACT_ID"
            oForm.lCallValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            mnuCalls.Text = "Calls: " & AdoGetRowCount("SELECT * FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID)
            lblCall.Text = mnuCalls.Text
        Catch ex As Exception
            MsgBox("Error showing calls: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' In CONTACTS_CONTACTS the current contact sits in CC_CONTACT_ID and the linked contact in
    ''' CC_CONTACT2_ID. Only rows where this contact is in CC_CONTACT_ID are shown and counted.
    ''' </summary>
    Private Sub btnViewContacts_Click()
        ' View contacts form
        Dim oForm As frmViewContacts
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewContacts
            oForm.ResetInited()
            oForm.sContactSQL = "SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID
            oForm.sContactTable = "CONTACTS_CONTACTS"
            oForm.sContactFldID = "CC_CONTACT2_ID"
            oForm.sContactFldPK = "CC_ID"
            oForm.sContactFldNote = "CC_NOTE"
            oForm.sContactFldParent = "CC_CONTACT_ID"
            oForm.lContactValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            mnuContacts.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID)
            lblContact.Text = mnuContacts.Text
        Catch ex As Exception
            MsgBox("Error showing contacts: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Configures frmViewDocs with the CONTACT_DOCS columns and this contact's OID. It then
    ''' refreshes the "Documents: n" text on the menu and copies it to the label.
    ''' </summary>
    Private Sub btnViewDocs_Click()
        ' View docs form
        Dim oForm As frmViewDocs
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewDocs
            oForm.ResetInited()
            oForm.sDocSQL = "SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID
            oForm.sDocTable = "CONTACT_DOCS"
            oForm.sDocFldID = "CD_ID"
            oForm.sDocFldURL = "CD_URL"
            oForm.sDocFldDate = "CD_DATE"
            oForm.sDocFldDesc = "CD_DESC"
            oForm.sDocFldParent = "CD_CONTACT_ID"
            oForm.lDocValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            mnuDocs.Text = "Documents: " & AdoGetRowCount("SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID)
            lblDoc.Text = mnuDocs.Text
        Catch ex As Exception
            MsgBox("Error showing documents: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The employees form receives no filter fields. After it closes, the count is recomputed from
    ''' the selected contact's company name. Only the menu text is updated here, and any failure
    ''' shows "Employees: 0" together with a message.
    ''' </summary>
    Private Sub btnViewEmployees_Click()
        ' View employees form
        Dim oForm As frmViewEmployees
        Dim lhWnd As IntPtr
        Dim lret As Integer
        Dim oContact As Contact

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewEmployees
            oForm.ResetInited()
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            oContact = Nothing
            Try
                oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                mnuEmployees.Text = "Employees: " & GetEmployeesCount(oContact.CompanyName)
            Catch ex As Exception
                mnuEmployees.Text = "Employees: 0"
                MsgBox("Error getting employees count: " & ex.Message)
            Finally
                If Not oContact Is Nothing Then
                    oContact.Dispose()
                End If
                oContact = Nothing
            End Try
        Catch ex As Exception
            MsgBox("Error showing employees: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Configures frmViewNotes from the CONTACT_NOTES columns filtered by CN_CONTACT_ID, then
    ''' refreshes the "Notes: n" count on the menu and the label.
    ''' </summary>
    Private Sub btnViewNotes_Click()
        ' View notes form
        Dim oForm As frmViewNotes
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewNotes
            oForm.ResetInited()
            oForm.sNoteSQL = "SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID
            oForm.sNoteTable = "CONTACT_NOTES"
            oForm.sNoteFldID = "CN_ID"
            oForm.sNoteFldSubject = "CN_SUBJECT"
            oForm.sNoteFldDate = "CN_DATE"
            oForm.sNoteFldNote = "CN_NOTE"
            oForm.sNoteFldFile = "CN_FILE"
            oForm.sNoteFldParent = "CN_CONTACT_ID"
            oForm.lNoteValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            mnuNotes.Text = "Notes: " & AdoGetRowCount("SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID)
            lblNote.Text = mnuNotes.Text
        Catch ex As Exception
            MsgBox("Error showing notes: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads CP_VALUE from this contact's CONTACT_PROFILES row with CP_DETAIL_ID=2 and appends it
    ''' to a Yahoo Finance quote address opened through ShellExec. No row, or a null value turned
    ''' into "" by NullVal, leads to the error message instead.
    ''' </summary>
    Private Sub btnViewStockExchange_Click()
        'View contact's stock exchange data in a browser
        Dim rsTemp As Recordset
        Dim sSQL As String
        Dim sCode As String

        Try
            If RequestProcessesStop() Then Exit Sub

            ' Get Stock Exchange symbol
            sSQL = "SELECT CP_VALUE FROM CONTACT_PROFILES" _
                & " WHERE CP_CONTACT_ID=" & lSelItemOID _
                & " AND CP_DETAIL_ID=2"
            rsTemp = AdoSelect(sSQL)
            If Not rsTemp.EOF Then
                sCode = NullVal(rsTemp.Fields("CP_VALUE").Value, "")
            Else
                sCode = ""
            End If
            ' The recordset is closed on both the EOF and non-EOF paths, before the code is used.
            rsTemp.Close()
            rsTemp = Nothing

            If Not sCode = "" Then
                ' Open stock exchange in web browser
                sCode = "http://finance.yahoo.com/q?s=" & sCode
                ShellExec(sCode, "")
                Me.BringToFront()
            Else
                ShowError("Please specify 'Stock Exchange Symbol' first!")
            End If
        Catch ex As Exception
            MsgBox("Error showing stock exchange: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Configures frmViewTasks with the TASKS_CONTACTS link columns (task ID, key, role, status and
    ''' parent) and this contact's OID. It then refreshes the "Tasks: n" count on the menu and the
    ''' label.
    ''' </summary>
    Private Sub btnViewTasks_Click()
        ' View tasks form
        Dim oForm As frmViewTasks
        Dim lhWnd As IntPtr
        Dim lret As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            lhWnd = clsSysAPI.GetActiveWindow()
            oForm = New frmViewTasks
            oForm.ResetInited()
            oForm.sTaskSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID
            oForm.sTaskTable = "TASKS_CONTACTS"
            oForm.sTaskFldID = "TC_TASK_ID"
            oForm.sTaskFldPK = "TC_ID"
            oForm.sTaskFldRole = "TC_ROLE"
            oForm.sTaskFldStatus = "TC_STATUS"
            oForm.sTaskFldParent = "TC_CONTACT_ID"
            oForm.lTaskValParent = lSelItemOID
            oForm.ShowDialog()
            oForm.Dispose()
            oForm = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            mnuTasks.Text = "Tasks: " & AdoGetRowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID)
            lblTask.Text = mnuTasks.Text
        Catch ex As Exception
            MsgBox("Error showing tasks: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Places the picker over ctlOrig, at the same location and size and in the same parent. It
    ''' starts hidden, so it appears only when something sets Visible.
    ''' </summary>
    Private Sub SetupDatePicker(ByRef picker As DateTimePickerControl.DateTimePicker, ByRef ctlOrig As Control)
        ' Adding the picker to ctlOrig's parent puts both controls in the same coordinate space,
        ' so the copied Location lines up. ctlOrig must already belong to a container, otherwise
        ' Parent is Nothing and this line throws.
        ctlOrig.Parent.Controls.Add(picker)
        With picker
            'set position
            .Location = ctlOrig.Location
            'set size
            .Size = ctlOrig.Size
            .Format = DateTimePickerControl.DateTimePickerFormat.Short
            .BackColor = clrEditable
            .Visible = False
        End With
    End Sub

    ''' <summary>
    ''' m_picker2 overlays txtDetails and m_picker3 overlays cmbDetails2, sharing each control's
    ''' position and size.
    ''' </summary>
    Private Sub InitDatePickers()
        m_picker2 = New DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker2, txtDetails)
        m_picker3 = New DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker3, cmbDetails2)
    End Sub

End Class
