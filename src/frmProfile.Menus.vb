' Menu and command side of the profile form for one selected contact or company. It builds header
' text, sets the link-count captions, and routes each menu click (the plain and the "List"
' variants) to a shared btn*_Click routine. It toggles show-all and editing modes, deletes a
' profile, follows a link, and adds features or template details. The routines share form state:
' lSelItemOID and bSelItemCompany name the selected item, bShowAll and bEditable drive list
' population, and lSelProfileID and sSelDetail hold selections across a rebuild. Most actions
' first call RequestProcessesStop and do nothing when it returns True.
Option Strict Off
Option Explicit On

Imports InTheHand.Data.Adoce
Imports System
Imports InTheHand.PocketOutlook


Partial Public Class frmProfile
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' For a company the text is "Company 'Name'", plus a "Subsidiary of" line unless
	''' GetParentCompany returns "_Root_". For a person it is the contact name, then a second line
	''' only when a job title or company exists, with ", " only when both do. For example, no title
	''' and company "Acme" gives "Name" &amp; vbNewLine &amp; "Acme".
	''' </summary>
	Private Function GetHeaderInfo(ByRef pItem As Contact, ByVal bCompany As Boolean) As String

        Dim sInfo As String

        If bCompany = True Then
            sInfo = "Company '" & pItem.CompanyName & "'"

            Dim sComp As String
            sComp = GetParentCompany(pItem.CompanyName)
            If sComp <> "_Root_" Then
                sInfo = sInfo & vbNewLine & "Subsidiary of '" & sComp & "'"
            End If

        Else
            sInfo = GetContactName(pItem)
            If pItem.JobTitle <> "" Or pItem.CompanyName <> "" Then
                sInfo = sInfo & vbNewLine
            End If

            If pItem.JobTitle <> "" Then
                sInfo = sInfo & pItem.JobTitle
            End If

            If pItem.CompanyName <> "" Then
                If pItem.JobTitle <> "" Then
                    sInfo = sInfo & ", "
                End If
                sInfo = sInfo & pItem.CompanyName
            End If
        End If

        GetHeaderInfo = sInfo

    End Function
	
	''' <summary>
	''' Counts come from the link tables filtered on lSelItemOID, not on pItem, which is read only
	''' for its company name. Each menu caption is copied into its matching label so both show the
	''' same figure.
	''' </summary>
	Private Sub SetupLinksMenu(ByRef pItem As Contact)

        Dim sSQL As String

        mnuAppoints.Text = "Appointments: " & CStr(AdoGetRowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID))
        Me.lblAppoint.Text = Me.mnuAppoints.Text
        mnuTasks.Text = "Tasks: " & CStr(AdoGetRowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID))
        Me.lblTask.Text = Me.mnuTasks.Text
        mnuContacts.Text = "Contacts: " & CStr(AdoGetRowCount("SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID))
        Me.lblContact.Text = Me.mnuContacts.Text
        mnuNotes.Text = "Notes: " & CStr(AdoGetRowCount("SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID))
        Me.lblNote.Text = Me.mnuNotes.Text
        mnuDocs.Text = "Documents: " & CStr(AdoGetRowCount("SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID))
        Me.lblDoc.Text = Me.mnuDocs.Text
        mnuCalls.Text = "Calls: " & CStr(AdoGetRowCount("SELECT * FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID))
        Me.lblCall.Text = Me.mnuCalls.Text
        ' Employee and stock-exchange items apply only to companies; for a person the count is
        ' fixed at 0 and all four items are disabled.
        If bSelItemCompany = True Then
            mnuEmployees.Text = "Employees: " & GetEmployeesCount(pItem.CompanyName)
            mnuEmployees.Enabled = True
            Me.mnuListEmployees.Enabled = True
            Me.mnuStockExchange.Enabled = True
            Me.mnuListStockExchange.Enabled = True
        Else
            mnuEmployees.Text = "Employees: 0"
            mnuEmployees.Enabled = False
            Me.mnuListEmployees.Enabled = False
            Me.mnuStockExchange.Enabled = False
            Me.mnuListStockExchange.Enabled = False
        End If

    End Sub
	
	''' <summary>
	''' Each menu handler below only forwards to a btn*_Click routine, so a menu item and its "List"
	''' twin run the same code.
	''' </summary>
	Private Sub mnuSendMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSendMail.Click
		btnSendMail_Click()
	End Sub
	
	Private Sub mnuViewDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewDetails.Click
		btnPersonalData_Click()
		
	End Sub
	
	Private Sub mnuStockExchange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuStockExchange.Click
		btnViewStockExchange_Click()
		
	End Sub
	
	Private Sub mnuAppoints_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAppoints.Click
		btnViewAppoints_Click()
		
	End Sub
	
	Private Sub mnuTasks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTasks.Click
		btnViewTasks_Click()
		
	End Sub
	
	Private Sub mnuContacts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuContacts.Click
		btnViewContacts_Click()
		
	End Sub
	
	Private Sub mnuNotes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNotes.Click
		btnViewNotes_Click()
		
	End Sub
	
	Private Sub mnuDocs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDocs.Click
		btnViewDocs_Click()
		
	End Sub
	
	Private Sub mnuCalls_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuCalls.Click
		btnViewCalls_Click()
		
	End Sub
	
	Private Sub mnuEmployees_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEmployees.Click
		btnViewEmployees_Click()
		
	End Sub
	
	''' <summary>
	''' bMyAction lets code that fills the combo change its selection without this handler marking
	''' the form updated or saving. A SelectedIndex of -1 makes the Items lookup throw, and the
	''' Catch reports it.
	''' </summary>
	Private Sub cmbDetails_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbDetails.SelectedIndexChanged

        Try
            If bMyAction = True Then
                Exit Sub
            End If

            bUpdated = True

            ' The chosen MyList item's Name becomes the detail text, which SaveDetailText then
            ' stores.
            With CType(Me.cmbDetails.Items(Me.cmbDetails.SelectedIndex), MyList)
                txtDetails.Text = .Name
            End With

            SaveDetailText()

        Catch ex As System.Exception
            MsgBox("Error selecting combo: " & ex.Message)

        End Try

    End Sub
	
	Private Sub mnuListDetails_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListDetails.Click
		btnPersonalData_Click()
		
	End Sub
	
	Private Sub mnuListStockExchange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListStockExchange.Click
		btnViewStockExchange_Click()
		
	End Sub
	
	Private Sub mnuListSendMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListSendMail.Click
		btnSendMail_Click()
		
	End Sub
	
	Private Sub mnuListAppoints_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListAppoints.Click
		btnViewAppoints_Click()
		
	End Sub
	
	Private Sub mnuListCalls_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListCalls.Click
		btnViewCalls_Click()
		
	End Sub
	
	Private Sub mnuListContacts_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListContacts.Click
		btnViewContacts_Click()
		
	End Sub
	
	Private Sub mnuListDocs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListDocs.Click
		btnViewDocs_Click()
		
	End Sub
	
	Private Sub mnuListEmployees_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListEmployees.Click
		btnViewEmployees_Click()
		
	End Sub
	
	Private Sub mnuListNotes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListNotes.Click
		btnViewNotes_Click()
		
	End Sub
	
	Private Sub mnuListTasks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListTasks.Click
		btnViewTasks_Click()
		
	End Sub
	
	Private Sub mnuOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptions.Click
		btnEditOptions_Click()
	End Sub
	
	''' <summary>
	''' Flips show-all, syncs the four check marks that mirror it, records the current selections,
	''' and rebuilds the form.
	''' </summary>
	Private Sub btnShowAll_Click()
		
		' The flag is toggled outside the Try, so it stays flipped even if the refresh below
		' fails.
		bShowAll = Not bShowAll
		
		Dim sSel As String
		Dim sProfSelID As String
		
		Try
			mnuShowAll.Checked = bShowAll
			mnuListShowAll.Checked = bShowAll
			mnu2ShowAll.Checked = bShowAll
			mnuList2ShowAll.Checked = bShowAll
			
			' Selection keys are captured before RefreshForm rebuilds the lists; an empty profile
			' key becomes 0, so no profile is recorded as selected.
			sSelDetail = GetSelectedLVIKey(Me.lstDetails)
			sProfSelID = GetSelectedLVIKey(Me.lstProfile)
			If Len(sProfSelID) > 0 Then
				lSelProfileID = CInt(sProfSelID)
			Else
				lSelProfileID = 0
			End If
			
			' Both tabs are marked as not initialised before RefreshForm(False) runs.
			bInitedTab1 = False
			bInitedTab2 = False
			
			RefreshForm(False)
			
		Catch ex As System.Exception
			MsgBox("Error refreshing data: " & ex.Message)
			
		End Try
		
	End Sub
	
	Private Sub mnuShowAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuShowAll.Click
		btnShowAll_Click()
		
	End Sub
	
	Private Sub mnuListShowAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListShowAll.Click
		btnShowAll_Click()
		
	End Sub
	
	''' <summary>
	''' Same sequence as btnShowAll_Click, but for bEditable and its four check marks.
	''' </summary>
	Private Sub btnAllowEditing_Click()
		
		bEditable = Not bEditable
		
		Dim sSel As String
		Dim sProfSelID As String
		
		Try
			mnuAllowEditing.Checked = bEditable
			mnuListAllowEditing.Checked = bEditable
			mnu2AllowEditing.Checked = bEditable
			mnuList2AllowEditing.Checked = bEditable
			
			sSelDetail = GetSelectedLVIKey(Me.lstDetails)
			sProfSelID = GetSelectedLVIKey(Me.lstProfile)
			If Len(sProfSelID) > 0 Then
				lSelProfileID = CInt(sProfSelID)
			Else
				lSelProfileID = 0
			End If
			
			bInitedTab1 = False
			bInitedTab2 = False
			
			RefreshForm(False)
			
		Catch ex As System.Exception
			MsgBox("Error refreshing data: " & ex.Message)
			
		End Try
		
	End Sub
	
	Private Sub mnuAllowEditing_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAllowEditing.Click
		btnAllowEditing_Click()
		
	End Sub
	
	Private Sub mnuListAllowEditing_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListAllowEditing.Click
		btnAllowEditing_Click()
		
	End Sub
	
	''' <summary>
	''' Deletes the selected contact after confirmation. Link rows go first, then, for a company,
	''' its subsidiaries are reparented and its employees are renamed. Last, the contact is deleted,
	''' bSelItemDelete is set and the form closes. Errors in the inner Try blocks are shown but do
	''' not stop the deletion; only an error outside them ends it early.
	''' </summary>
	Private Sub btnDeleteProfile_Click()

        Dim sSQL, sMsg As String
        Dim iTop, i As Integer
        Dim sComp, sCompID As String
        Dim colItems As OutlookItemCollection
        Dim pItem As Contact
        Dim sParentName, sFilter, sQuote As String
        Dim rs As Recordset

        Try
            If RequestProcessesStop() Then Exit Sub

            sMsg = "Are you sure you want to delete this profile?"
            If ShowConfirm(sMsg) = False Then Exit Sub

            ' Each link table is cleared by the contact's ID before the contact itself is removed.
            sSQL = "DELETE FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            ' Contact-to-contact links are stored in both directions, so rows naming this contact
            ' as either side are removed.
            sSQL = "DELETE FROM CONTACTS_CONTACTS WHERE CC_CONTACT2_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_IMAGES WHERE CI_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_PGROUPS WHERE CPG_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)

            ' A deleted company's subsidiaries are moved up to its own parent. If it has no parent
            ' they lose their CHILD_COMPANIES row.
            If bSelItemCompany = True Then
                sSQL = "SELECT CCO_PARENT_ID FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & lSelItemOID
                sCompID = CStr(AdoGetFirstField(sSQL))
                ' A parent ID of 0 means the company has no parent, so sParentName stays empty.
                If Not IsDBNull(sCompID) _
                  And Not CDbl(sCompID) = 0 Then
                    Try
                        ' Example: company 7 with parent 3 and subsidiaries 9 and 10. The rows
                        ' with CCO_PARENT_ID=7 are rewritten to 3, so 9 and 10 become subsidiaries
                        ' of 3.
                        pItem = pOLA.GetItemFromOid(CInt(sCompID), ItemType.Contact)
                        sParentName = pItem.CompanyName
                        'Before deleting the company, need to set the parent of the children
                        sSQL = "SELECT * FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & lSelItemOID
                        rs = AdoSelectDyn(sSQL)
                        Do While Not rs.EOF
                            rs.Fields("CCO_PARENT_ID").Value = sCompID
                            rs.Update()
                            rs.MoveNext()
                        Loop
                        rs.Close()
                        rs = Nothing
                    Catch ex As System.Exception
                        MsgBox("Error finding parent company " & sCompID & ": " & ex.Message)
                        ' When the parent contact cannot be loaded (pItem is still Nothing), its
                        ' CHILD_COMPANIES rows, as child and as parent, are removed, and employees
                        ' end up with no company name. A parent that was loaded keeps its rows.
                        If pItem Is Nothing Then
                            sParentName = ""
                            sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & sCompID
                            AdoUpdate(sSQL)
                            sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & sCompID
                            AdoUpdate(sSQL)
                        End If
                    Finally
                        ' The parent contact is disposed whether or not the reparenting succeeded.
                        If Not pItem Is Nothing Then
                            pItem.Dispose()
                            pItem = Nothing
                        End If
                    End Try
                Else
                    sParentName = ""
                End If
                ' Runs whether or not a parent was found, so the company's own child row is always
                ' gone before the contact is deleted. Children not moved to a parent above (a
                ' top-level company's, or when the parent was not found) lose their row and so
                ' become top-level companies.
                sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & lSelItemOID
                AdoUpdate(sSQL)
                sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & lSelItemOID
                AdoUpdate(sSQL)

                ' colItems starts as Nothing so the Finally disposes a collection only when
                ' Restrict returned one.
                colItems = Nothing
                Try
                    pItem = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                    sComp = pItem.CompanyName
                    pItem.Dispose()
                    pItem = Nothing
                    sQuote = Chr(34)
                    ' With sComp "Acme" the filter is [CompanyName] = "Acme" And [FileAs] <>
                    ' "Acme". This picks the people working at the company and excludes the
                    ' company's own entry. Each match gets sParentName, which is empty when there
                    ' is no parent.
                    sFilter = "[CompanyName] = " & sQuote & sComp & sQuote & " And [FileAs] <> " & sQuote & sComp & sQuote
                    colItems = pOLA.Contacts.Items.Restrict(sFilter)
                    ' Indices run from Count - 1 down to 0; each employee is saved and disposed in
                    ' turn.
                    For iTop = colItems.Count - 1 To 0 Step -1
                        pItem = colItems.Item(iTop)
                        pItem.CompanyName = sParentName
                        pItem.Save()
                        pItem.Dispose()
                    Next iTop

                Catch ex As System.Exception
                    MsgBox("Error setting new company: " & ex.Message)

                Finally
                    If Not colItems Is Nothing Then
                        colItems.Dispose()
                        colItems = Nothing
                    End If
                End Try
            End If

            ' The loop above disposes employee items without clearing pItem. Resetting it here
            ' stops the Finally below from disposing one of them again.
            pItem = Nothing

            Try
                pItem = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                ' If loading or deleting the contact fails, the error is shown and execution still
                ' reaches the flag and Close below.
                pItem.Delete()

            Catch ex As System.Exception
                MsgBox("Error finding contact " & lSelItemOID & ": " & ex.Message)

            Finally
                If Not pItem Is Nothing Then
                    pItem.Dispose()
                    pItem = Nothing
                End If
            End Try

            ' Set just before closing, after the contact deletion step, whether that step
            ' succeeded or reported an error.
            bSelItemDelete = True

            Me.Close()

        Catch ex As System.Exception
            MsgBox("Error deleting profile: " & ex.Message)

        End Try

    End Sub
	
	Private Sub mnuDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDelete.Click
		btnDeleteProfile_Click()
	End Sub
	
	''' <summary>
	''' Ignores activation with nothing selected. Otherwise it saves the current detail text before
	''' SetDetailText loads the activated row's text.
	''' </summary>
	Private Sub lstDetails_ItemActivate(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lstDetails.ItemActivate
		
		Try
			If Me.lstDetails.SelectedIndices.Count = 0 Then Exit Sub
			If RequestProcessesStop() Then Exit Sub
			
			SaveDetailText()
			SetDetailText()
			
		Catch ex As System.Exception
			MsgBox("Error selecting row: " & ex.Message)
			
		End Try
		
	End Sub

    Private Sub btnFollowLink_Click()

        Dim sPath, sMsg As String

        Try
            If RequestProcessesStop() Then Exit Sub

            If Me.lstProfile.SelectedIndices.Count = 0 Then Exit Sub
            sPath = Me.txtDetails2.Text
            If Len(sPath) = 0 Then Exit Sub

            If Mid(sPath, 1, 1) <> "\" _
              And Mid(sPath, 1, 5) <> "http:" _
              And Mid(sPath, 1, 6) <> "https:" _
              And Mid(sPath, 1, 4) <> "ftp:" _
              And Mid(sPath, 1, 7) <> "mailto:" Then
                If Mid(sPath, 1, 2) <> "//" Then
                    sPath = "http://" & sPath
                Else
                    sPath = "http:" & sPath
                End If
                ' The completed address is written back to the text box, so it appears as it was
                ' opened.
                txtDetails2.Text = sPath
            End If

            ShellExec(sPath, "")
            ' Brings the form to the front again after ShellExec.
            Me.BringToFront()

        Catch ex As System.Exception
            MsgBox("Error following link: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Inserts a new CONTACT_PROFILES row for this contact with defaults: name "Noname", string
    ''' type, normal importance, no format and CP_URL 0. It then opens frmEditFeature on that row,
    ''' using the column names set below. Afterward the profile list is rebuilt with the new row
    ''' selected and activated.
    ''' </summary>
    Private Sub btnAddFeature_Click()

        Dim dlgFeat As frmEditFeature
        Dim sMsg As String
        Dim iID, lret As Integer
        Dim rs As Recordset
        Dim lhWnd As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub

            ' AdoGetID supplies the new CP_ID, and the query filtered on it opens an updatable
            ' recordset to add the row into.
            iID = AdoGetID("SELECT * FROM CONTACT_PROFILES")
            rs = AdoSelectDyn("SELECT * FROM CONTACT_PROFILES WHERE CP_ID=" & iID)
            rs.AddNew()
            rs.Fields("CP_ID").Value = iID
            rs.Fields("CP_CONTACT_ID").Value = lSelItemOID
            rs.Fields("CP_DETAIL_ID").Value = 0
            rs.Fields("CP_NAME").Value = "Noname"
            rs.Fields("CP_TYPE").Value = vbString
            rs.Fields("CP_FORMAT").Value = System.DBNull.Value
            rs.Fields("CP_IMPORTANCE").Value = ciImpNormal
            rs.Fields("CP_DATE").Value = Now
            rs.Fields("CP_URL").Value = 0
            rs.Update()
            rs.Close()
            rs = Nothing

            ' The active window is saved before the modal dialog and brought back to the
            ' foreground and activated once it closes.
            lhWnd = clsSysAPI.GetActiveWindow()
            dlgFeat = New frmEditFeature
            dlgFeat.sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_ID=" & iID
            dlgFeat.sFldID = "CP_ID"
            dlgFeat.sFldName = "CP_NAME"
            dlgFeat.sFldType = "CP_TYPE"
            dlgFeat.sFldFormat = "CP_FORMAT"
            dlgFeat.sFldImp = "CP_IMPORTANCE"
            ' An empty field name is passed for the default value, lookup and description.
            dlgFeat.sFldDefValue = ""
            dlgFeat.sFldLookup = ""
            dlgFeat.sFldDesc = ""
            dlgFeat.sFldURL = "CP_URL"
            dlgFeat.ShowDialog()
            dlgFeat.Dispose()
            dlgFeat = Nothing
            lret = clsSysAPI.SetForegroundWindow(lhWnd)
            clsSysAPI.SetActiveWindow(lhWnd)

            PopulateProfileList(lstProfile, lSelItemOID, bShowAll, bEditable)
            SetListViewSelection(lstProfile, iID)
            ' Calling the activation handler directly loads the new row's details as if the user
            ' had activated it.
            lstProfile_ItemActivate(lstProfile, Nothing)

        Catch ex As System.Exception
            MsgBox("Error adding feature: " & ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Copies the details of the template chosen in cmbTemplate into this contact's profile.
    ''' Deprecated details are skipped, and so are those already present (matched by CP_DETAIL_ID),
    ''' so applying a template twice adds nothing. The profile selection from before the call is
    ''' restored afterward.
    ''' </summary>
    Private Sub btnAddTemplate_Click()

        Dim rs, rs1 As Recordset
        Dim iID As Integer
        Dim sSQL, sMsg As String
        Dim cmbSel As MyList
        Dim sSel As String
        Dim iSel As Integer

        Try
            If RequestProcessesStop() Then Exit Sub

            If Me.cmbTemplate.SelectedIndex < 0 Then Exit Sub
            rs = Nothing

            ' The selected profile key is kept so the same row can be reselected after the list is
            ' rebuilt; an empty key becomes 0.
            sSel = GetSelectedLVIKey(lstProfile)
            If Len(sSel) > 0 Then
                iSel = CInt(sSel)
            Else
                iSel = 0
            End If

            cmbSel = CType(Me.cmbTemplate.Items(Me.cmbTemplate.SelectedIndex), MyList)
            sSQL = "SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_TEMPLATE_ID=" & cmbSel.ItemData
            rs1 = AdoSelect(sSQL)

            Try
                rs = AdoCreateRS()
                sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & lSelItemOID
                ' rs holds only this contact's profile rows, so the duplicate check below is per
                ' contact.
                rs.Open(sSQL, GetAdoCon(), LockType.Optimistic, System.Data.CommandType.Text)

                Do While Not rs1.EOF
                    ' Example: template details 11, 12 and 13, where 12 is deprecated and 11 is
                    ' already in the profile. Only 13 is added.
                    If Not rs1.Fields("CTD_DEPR").Value Then
                        If Not AdoFind(rs, "CP_DETAIL_ID", rs1.Fields("CTD_ID").Value) Then
                            rs.AddNew()
                            ' Each new row gets its own ID from AdoGetID with the table name, and
                            ' copies name, type, format, importance, default value and URL from
                            ' the template detail.
                            rs.Fields("CP_ID").Value = AdoGetID("CONTACT_PROFILES")
                            rs.Fields("CP_CONTACT_ID").Value = lSelItemOID
                            rs.Fields("CP_DETAIL_ID").Value = rs1.Fields("CTD_ID").Value
                            rs.Fields("CP_NAME").Value = rs1.Fields("CTD_NAME").Value
                            rs.Fields("CP_TYPE").Value = rs1.Fields("CTD_TYPE").Value
                            rs.Fields("CP_FORMAT").Value = rs1.Fields("CTD_FORMAT").Value
                            rs.Fields("CP_IMPORTANCE").Value = rs1.Fields("CTD_IMPORTANCE").Value
                            rs.Fields("CP_VALUE").Value = rs1.Fields("CTD_DEF_VALUE").Value
                            rs.Fields("CP_DATE").Value = Now
                            rs.Fields("CP_URL").Value = rs1.Fields("CTD_URL").Value
                            ' Each row is written by its own Update, so rows added before an error
                            ' in this loop remain.
                            rs.Update()
                        End If
                    End If
                    rs1.MoveNext()
                Loop

            Catch ex As System.Exception
                MsgBox("Error applying template: " & ex.Message)

            Finally
                ' The target recordset is closed and disposed even when applying the template
                ' fails part way.
                If Not rs Is Nothing Then
                    rs.Close()
                    rs.Dispose()
                End If
                rs = Nothing
            End Try

            rs1.Close()
            rs1 = Nothing
            cmbSel = Nothing

            ' The list is rebuilt and the earlier selection reactivated, so the displayed details
            ' match the refreshed rows.
            PopulateProfileList(lstProfile, lSelItemOID, bShowAll, bEditable)
            SetListViewSelection(lstProfile, iSel)
            lstProfile_ItemActivate(lstProfile, Nothing)

        Catch ex As System.Exception
            MsgBox("Error adding template: " & ex.Message)

        End Try

    End Sub

End Class
