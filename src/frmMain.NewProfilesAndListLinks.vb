' Creates new company and person profiles under the selected node of treeProfiles, and opens the
' call, contact, document and note dialogs for the appointment or task selected in lstList2 or
' lstList3. Every handler returns early when RequestProcessesStop returns True. Before each modal
' dialog, it saves the active window handle and restores that window afterwards. The two profile
' handlers share form-level fields. They write the new record first and add its tree node, set
' lSelItemOID, bSelItemCompany and bSelItemNew, and show frmProfile. After the dialog closes,
' bSelItemDelete decides whether the new node or the current selection is refreshed. The four view
' handlers give one dialog class the table, column names and parent ID for either appointments or
' tasks, then recount the rows into a menu caption.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports InTheHand.Data.Adoce
Imports System.Math
Imports InTheHand.PocketOutlook

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

    '==============================================================================================================
	Private Sub btnNewCompanyProfile_Click()
		
		' Any exception from creating the record, the tree node or the dialog is reported by
		' MsgBox, and Finally puts the cursor back to default on every path, including the early
		' exits.
		Try
            ' Nothing is created when RequestProcessesStop returns True.
            If RequestProcessesStop() Then Exit Sub

            If treeProfiles.SelectedNode Is Nothing Then Exit Sub
			
			' bNoCompany ends True when the target is a category node (closed or open image) or
			' the "<No Company>" company node, and only in that case is no CHILD_COMPANIES link
			' written. A node with any other image is rejected.
			Dim bNoCompany As Boolean = False
            If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY Then
                bNoCompany = True
            ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then
                bNoCompany = True
            ElseIf treeProfiles.SelectedNode.ImageIndex <> eTreeImg.TIMG_COMPANY Then
                ShowError("Please select a category, group or company!")
                Exit Sub
            End If
			
            ' The "<No Company>" placeholder has the company image, so it is told apart only by
            ' its Tag. With Option Strict Off, the Tag comparison is late bound as a string.
            If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_COMPANY And treeProfiles.SelectedNode.Tag = "<No Company>" Then bNoCompany = True
			
			' True marks the pending item as a company; the person handler sets this to False.
			bSelItemCompany = True
			' sText is passed to CreateCompanyAsNeeded, and the same variable then serves as both
			' key and display text of the new node.
			Dim sText As String = "CompanyNoname"
            lSelItemOID = CreateCompanyAsNeeded(sText)
            Dim tnCompanyNew As TreeNode = AddTreeNode(treeProfiles.SelectedNode, eTreeImg.TIMG_COMPANY, sText, sText)
            ' The contact count of the selected node is recomputed now that it has a new child.
            SetupContactCount(treeProfiles.SelectedNode)
            ' If the selected node has the open-category image, its Tag is converted with CInt and
            ' linked to the new OID through SetGroupForContact.
            If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then SetGroupForContact(lSelItemOID, CInt(treeProfiles.SelectedNode.Tag))
            ' Independently, an open-category parent also gets the link, so both calls can run for
            ' one new company.
            If (treeProfiles.SelectedNode.Parent IsNot Nothing) AndAlso treeProfiles.SelectedNode.Parent.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then
                SetGroupForContact(lSelItemOID, CInt(treeProfiles.SelectedNode.Parent.Tag))
            End If

            If Not bNoCompany Then
                Dim curADO As Recordset = Nothing
                ' The parent company's ID is resolved from the selected company node's Tag through
                ' the same CreateCompanyAsNeeded call used for the new company.
                Dim lParentID As Integer = CreateCompanyAsNeeded(CStr(treeProfiles.SelectedNode.Tag))
                Try
                    ' When both calls return the same ID, no link row is written and the new node
                    ' is taken out of the tree, so a company is never recorded as its own child.
                    If lSelItemOID <> lParentID Then
                        curADO = AdoCreateRS()
                        Dim sSQL As String = "SELECT * FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & CStr(lSelItemOID)
                        curADO.Open(sSQL, GetAdoCon(), LockType.Optimistic, CommandType.Text)
                        ' EOF means the new company has no CHILD_COMPANIES row yet, so one is
                        ' added. Otherwise the existing row is reused and given the new parent,
                        ' and the node just added under the selection is removed.
                        If curADO.EOF Then curADO.AddNew() Else treeProfiles.SelectedNode.Nodes.Remove(tnCompanyNew)
                        curADO.Fields("CCO_COMPANY_ID").Value = lSelItemOID
                        curADO.Fields("CCO_PARENT_ID").Value = lParentID
                        curADO.Update()
                    Else
                        treeProfiles.SelectedNode.Nodes.Remove(tnCompanyNew)
                    End If
                Catch ex As Exception
                    MsgBox("Error setting parent company: " & ex.Message)
                Finally
                    ' The recordset is closed and disposed on every path. It stays Nothing when
                    ' the IDs matched and no query was opened.
                    If curADO IsNot Nothing Then 'close
                        curADO.Close()
                        curADO.Dispose()
                    End If
                    curADO = Nothing
                End Try
            End If

            ' The window that is active now is saved so that it can be brought back to the
            ' foreground once the modal dialog closes.
            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()
			
			' Mark as New
			bSelItemNew = True
            ' The wait cursor covers only the construction of frmProfile and is reset before
            ' ShowDialog blocks.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim frmpro As New frmProfile
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            frmpro.ShowDialog()
            frmpro.Dispose()
            frmpro = Nothing
			clsSysAPI.SetForegroundWindow(lHWndCurrent)
			clsSysAPI.SetActiveWindow(lHWndCurrent)

            ' bSelItemDelete is read after the dialog. If it is False, the new node and its menus
            ' are refreshed. If it is True, the flag is cleared for the next operation, and the
            ' current selection, if any, is refreshed instead of the new node.
            If Not bSelItemDelete Then
                UpdateCurrentNode(tnCompanyNew)
                UpdateTreeMenus(tnCompanyNew)
            Else
                bSelItemDelete = False
                If treeProfiles.SelectedNode IsNot Nothing Then
                    RefreshCurNode()
                    UpdateTreeMenus(treeProfiles.SelectedNode)
                End If
            End If
            FocusTreeAsNeeded()
            tnCompanyNew = Nothing

        Catch ex As Exception
            MsgBox("Error creating company: " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub
    '==============================================================================================================
    Private Sub btnNewContactProfile_Click()

        ' oCont is declared outside Try so that Finally can dispose it if an exception occurs
        ' after CreateContact.
        Dim oCont As Contact = Nothing
        Try
            If RequestProcessesStop() Then Exit Sub
			
			' A missing selection gets its own message. The empty ElseIf branches accept the
			' company, open company, both category images and department nodes, and any other
			' image is refused.
			If treeProfiles.SelectedNode Is Nothing Then
				ShowError("Please select a company or department!")
				Exit Sub
			ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_COMPANY Then
			ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_COMPANY_OPEN Then
            ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then
            ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY Then
            ElseIf treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_DEPARTMENT Then
            Else
                ShowError("Please select category, company or department!")
				Exit Sub
			End If
			
			' False marks the pending item as a person rather than a company.
			bSelItemCompany = False
            oCont = pOLA.CreateContact()
            Dim sCompany As String = ""
			Dim lID As Integer = 0
            ' Company and department are filled in only for company or department nodes whose Tag
            ' is not "<No Company>". The company name comes from GetCompanyNodeKey, not from the
            ' node text.
            If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_COMPANY Or treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_DEPARTMENT Then
                If treeProfiles.SelectedNode.Tag <> "<No Company>" Then
                    sCompany = GetCompanyNodeKey(treeProfiles, treeProfiles.SelectedNode)
                    oCont.CompanyName = sCompany

                    If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_DEPARTMENT Then
                        ' A department node's Tag becomes the Department only when its text does
                        ' not start with "<". For example, text "Sales" sets Department to the
                        ' Tag, while any node whose text begins with "<" leaves Department unset.
                        If Mid(treeProfiles.SelectedNode.Text, 1, 1) <> "<" Then
                            oCont.Department = treeProfiles.SelectedNode.Tag
                        End If
                    End If
                End If
            End If
			
			' lID stays 0 when there is no company name or GetCompanyID returns 0.
			If sCompany <> "" Then lID = GetCompanyID(sCompany)
			If lID = 0 Then
				' In that case, the current category filter is copied onto the contact unless it
				' is "<All Categories>" or "<No Category>", which leave Categories empty.
				If sCurCategory <> "<All Categories>" And sCurCategory <> "<No Category>" Then 
                    oCont.Categories = sCurCategory
                Else
                    oCont.Categories = ""
				End If
            Else
                ' The company is read as a Contact item by its OID, and its Categories string is
                ' passed to SetCategoriesForContact for the new person.
                Dim oItem As Contact = CType(pOLA.GetItemFromOid(lID, ItemType.Contact), Contact)
                Dim sCatOrig As String = oItem.Categories
                ' The company item is disposed right after its Categories string is read, since
                ' only that string is needed.
                oItem.Dispose()
                oItem = Nothing
                SetCategoriesForContact(oCont, sCatOrig)
            End If

            ' Placeholder "Noname" names are saved at once so that the contact gets an Oid, which
            ' the tree key and lSelItemOID both need before the dialog opens.
            Dim sFirst As String = "Noname"
            Dim sLast As String = "Noname"
            oCont.FirstName = sFirst
            oCont.LastName = sLast
			oCont.Save()
			
            ' The key joins the selected node's Tag, a space and the new Oid; for example, Tag
            ' "Sales" and Oid 42 give "Sales 42". The display text is "Noname Noname".
            Dim sKey As String = treeProfiles.SelectedNode.Tag & " " & oCont.Oid
            Dim sName As String = sFirst & " " & sLast
            Dim tnContactNew As TreeNode = AddTreeNode(treeProfiles.SelectedNode, eTreeImg.TIMG_CONTACT, sKey, sName)

            lSelItemOID = oCont.Oid

            ' The contact is disposed once its Oid has been copied, and setting it to Nothing
            ' keeps Finally from disposing it again.
            oCont.Dispose()
            oCont = Nothing
            SetupContactCount(treeProfiles.SelectedNode)
            ' Same group linking as for a new company: both the selected node and its parent are
            ' checked for the open-category image.
            If treeProfiles.SelectedNode.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then SetGroupForContact(lSelItemOID, CInt(treeProfiles.SelectedNode.Tag))
            If (treeProfiles.SelectedNode.Parent IsNot Nothing) AndAlso treeProfiles.SelectedNode.Parent.ImageIndex = eTreeImg.TIMG_CATEGORY_OPEN Then
                SetGroupForContact(lSelItemOID, CInt(treeProfiles.SelectedNode.Parent.Tag))
            End If

            ' The active window is saved so that focus can be returned to it after frmProfile
            ' closes.
            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()

            ' Mark as New
            bSelItemNew = True
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim frmPro As New frmProfile
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            frmPro.ShowDialog()
            frmPro.Dispose()
            frmPro = Nothing
            clsSysAPI.SetForegroundWindow(lHWndCurrent)
            clsSysAPI.SetActiveWindow(lHWndCurrent)

            ' Same post-dialog handling as for companies: if the item was deleted in the dialog,
            ' the flag is reset and the current selection is refreshed instead of the new node.
            If Not bSelItemDelete Then
                UpdateCurrentNode(tnContactNew)
                UpdateTreeMenus(tnContactNew)
            Else
                bSelItemDelete = False
                If treeProfiles.SelectedNode IsNot Nothing Then
                    RefreshCurNode()
                    UpdateTreeMenus(treeProfiles.SelectedNode)
                End If
            End If
            FocusTreeAsNeeded()
            tnContactNew = Nothing

        Catch ex As Exception
            MsgBox("Error creating person: " & ex.Message)
        Finally
            ' The contact is disposed here only when an exception left it alive.
            If oCont IsNot Nothing Then oCont.Dispose()
            oCont = Nothing
            Cursor.Current = Cursors.Default
        End Try

    End Sub
    '==============================================================================================================
    Private Sub btnViewCalls_Click()

        ' An iTabPane of 1 selects the appointment list lstList2 and the APPOINT_CALLS columns,
        ' and any other value uses lstList3 and TASK_CALLS. Because frmViewCalls receives the
        ' query, table and column names as fields, one dialog serves both.
        Try
            If RequestProcessesStop() Then Exit Sub
            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()

            Dim frmAppointCalls As New frmViewCalls
            ' ResetInited runs right after construction, before any of the configuration fields
            ' are assigned.
            frmAppointCalls.ResetInited()

            Dim lParentID As Integer
            If iTabPane = 1 Then        'appointments
                ' With no row selected, the unshown dialog is disposed and the handler exits.
                If lstList2.SelectedIndices.Count = 0 Then frmAppointCalls.Dispose() : Exit Sub 'None selected
                ' The selected item's key is converted with CInt. A non-numeric key throws and is
                ' reported by the Catch below. The ID is also kept in lSavedOID.
                lParentID = CInt(GetSelectedLVIKey(lstList2))
                lSavedOID = lParentID
                ' The parent ID is an Integer, so only its digits are concatenated into the SQL
                ' text.
                frmAppointCalls.sCallSQL = "SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lParentID
                frmAppointCalls.sCallTable = "APPOINT_CALLS"
                frmAppointCalls.sCallFldID = "AC_ID"
                frmAppointCalls.sCallFldSubject = "AC_SUBJECT"
                frmAppointCalls.sCallFldDate = "AC_DATE"
                frmAppointCalls.sCallFldNote = "AC_DETAILS"
                frmAppointCalls.sCallFldFile = "AC_FILE"
                frmAppointCalls.sCallFldOpen = "AC_OPEN"
                frmAppointCalls.sCallFldParent = "AC_APPOINT_ID"
                frmAppointCalls.lCallValParent = lParentID
                frmAppointCalls.ShowDialog()
                frmAppointCalls.Dispose()
                frmAppointCalls = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                ' After the dialog closes, the menu caption is recounted from the table. For
                ' example, three rows for the appointment give "Calls: 3".
                mnuCalls2.Text = "Calls: " & AdoGetRowCount("SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lParentID)
            Else    'tasks
                ' The task branch mirrors the appointment branch, using TASK_CALLS and its TC_
                ' columns.
                If lstList3.SelectedIndices.Count = 0 Then frmAppointCalls.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList3))
                lSavedOID = lParentID
                frmAppointCalls.sCallSQL = "SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & lParentID
                frmAppointCalls.sCallTable = "TASK_CALLS"
                frmAppointCalls.sCallFldID = "TC_ID"
                frmAppointCalls.sCallFldSubject = "TC_SUBJECT"
                frmAppointCalls.sCallFldDate = "TC_DATE"
                frmAppointCalls.sCallFldNote = "TC_DETAILS"
                frmAppointCalls.sCallFldFile = "TC_FILE"
                frmAppointCalls.sCallFldOpen = "TC_OPEN"
                frmAppointCalls.sCallFldParent = "TC_TASK_ID"
                frmAppointCalls.lCallValParent = lParentID
                frmAppointCalls.ShowDialog()
                frmAppointCalls.Dispose()
                frmAppointCalls = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                ' The count uses the same filter as the dialog query, so the caption reflects any
                ' rows added or removed in the dialog.
                mnuCalls2.Text = "Calls: " & AdoGetRowCount("SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & lParentID)
            End If

        Catch ex As Exception
            MsgBox("Error showing calls: " & ex.Message)
        End Try

    End Sub
    '==============================================================================================================
    Private Sub btnViewContacts_Click()

        ' Follows the same pattern as the call viewer. Here sContactFldID names the column that
        ' holds the linked contact, and the row's own key goes in sContactFldPK.
        Try
            If RequestProcessesStop() Then Exit Sub
            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()

            Dim frmAppointContacts As New frmViewContacts
            frmAppointContacts.ResetInited()

            Dim lParentID As Integer
            If iTabPane = 1 Then    'appointments
                ' An empty selection disposes the unshown dialog and exits without touching
                ' lSavedOID.
                If lstList2.SelectedIndices.Count = 0 Then frmAppointContacts.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList2))
                lSavedOID = lParentID
                frmAppointContacts.sContactSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lParentID
                frmAppointContacts.sContactTable = "APPOINTS_CONTACTS"
                frmAppointContacts.sContactFldID = "AC_CONTACT_ID"
                frmAppointContacts.sContactFldPK = "AC_ID"
                frmAppointContacts.sContactFldNote = "AC_NOTE"
                frmAppointContacts.sContactFldParent = "AC_APPOINT_ID"
                frmAppointContacts.lContactValParent = lParentID
                frmAppointContacts.ShowDialog()
                frmAppointContacts.Dispose()
                frmAppointContacts = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                ' The caption is recounted from APPOINTS_CONTACTS for the same appointment after
                ' the dialog closes.
                mnuContacts2.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lParentID)
            Else
                ' The task branch uses TASKS_CONTACTS and TC_ columns, laid out the same way as
                ' the appointment branch.
                If lstList3.SelectedIndices.Count = 0 Then frmAppointContacts.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList3))
                lSavedOID = lParentID
                frmAppointContacts.sContactSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lParentID
                frmAppointContacts.sContactTable = "TASKS_CONTACTS"
                frmAppointContacts.sContactFldID = "TC_CONTACT_ID"
                frmAppointContacts.sContactFldPK = "TC_ID"
                frmAppointContacts.sContactFldNote = "TC_NOTE"
                frmAppointContacts.sContactFldParent = "TC_TASK_ID"
                frmAppointContacts.lContactValParent = lParentID
                frmAppointContacts.ShowDialog()
                frmAppointContacts.Dispose()
                frmAppointContacts = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                mnuContacts2.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lParentID)
            End If

        Catch ex As Exception
            MsgBox("Error showing contacts: " & ex.Message)
        End Try
    End Sub
    '==============================================================================================================
    Private Sub btnViewDocs_Click()

        ' Follows the same pattern for documents. The dialog is given URL, description and date
        ' columns in place of the subject, note and file columns used for calls.
        Try
            If RequestProcessesStop() Then Exit Sub
            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()

            Dim frmAppointDocs As New frmViewDocs
            frmAppointDocs.ResetInited()

            Dim lParentID As Integer
            If iTabPane = 1 Then        'appointments
                ' With no row selected, the dialog is disposed and the handler exits.
                If lstList2.SelectedIndices.Count = 0 Then frmAppointDocs.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList2))
                lSavedOID = lParentID
                frmAppointDocs.sDocSQL = "SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lParentID
                frmAppointDocs.sDocTable = "APPOINT_DOCS"
                frmAppointDocs.sDocFldID = "AD_ID"
                frmAppointDocs.sDocFldURL = "AD_URL"
                frmAppointDocs.sDocFldDesc = "AD_DESC"
                frmAppointDocs.sDocFldDate = "AD_DATE"
                frmAppointDocs.sDocFldParent = "AD_APPOINT_ID"
                frmAppointDocs.lDocValParent = lParentID
                frmAppointDocs.ShowDialog()
                frmAppointDocs.Dispose()
                frmAppointDocs = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                ' The caption is recounted from APPOINT_DOCS for the selected appointment.
                mnuDocs2.Text = "Docs: " & AdoGetRowCount("SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lParentID)
            Else        'tasks
                ' The task branch reads lstList3 and the TASK_DOCS table with its TD_ columns.
                If lstList3.SelectedIndices.Count = 0 Then frmAppointDocs.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList3))
                lSavedOID = lParentID
                frmAppointDocs.sDocSQL = "SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" & lParentID
                frmAppointDocs.sDocTable = "TASK_DOCS"
                frmAppointDocs.sDocFldID = "TD_ID"
                frmAppointDocs.sDocFldURL = "TD_URL"
                frmAppointDocs.sDocFldDesc = "TD_DESC"
                frmAppointDocs.sDocFldDate = "TD_DATE"
                frmAppointDocs.sDocFldParent = "TD_TASK_ID"
                frmAppointDocs.lDocValParent = lParentID
                frmAppointDocs.ShowDialog()
                frmAppointDocs.Dispose()
                frmAppointDocs = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                mnuDocs2.Text = "Docs: " & AdoGetRowCount("SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" & lParentID)
            End If

        Catch ex As Exception
            MsgBox("Error showing documents: " & ex.Message)
        End Try
    End Sub
    '==============================================================================================================
    Private Sub btnViewNotes_Click()

        ' Follows the same pattern for notes. The dialog gets subject, date, note and file
        ' columns, with no open-flag column as in the call viewer.
        Try
            If RequestProcessesStop() Then Exit Sub

            Dim lHWndCurrent As IntPtr = clsSysAPI.GetActiveWindow()
            Dim frmAppointNotes As New frmViewNotes
            frmAppointNotes.ResetInited()

            Dim lParentID As Integer
            If iTabPane = 1 Then    'appointments
                ' An empty selection disposes the dialog without showing it.
                If lstList2.SelectedIndices.Count = 0 Then frmAppointNotes.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList2))
                lSavedOID = lParentID
                frmAppointNotes.sNoteSQL = "SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lParentID
                frmAppointNotes.sNoteTable = "APPOINT_NOTES"
                frmAppointNotes.sNoteFldID = "AN_ID"
                frmAppointNotes.sNoteFldSubject = "AN_SUBJECT"
                frmAppointNotes.sNoteFldDate = "AN_DATE"
                frmAppointNotes.sNoteFldNote = "AN_NOTE"
                frmAppointNotes.sNoteFldFile = "AN_FILE"
                frmAppointNotes.sNoteFldParent = "AN_APPOINT_ID"
                frmAppointNotes.lNoteValParent = lParentID
                frmAppointNotes.ShowDialog()
                frmAppointNotes.Dispose()
                frmAppointNotes = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                ' After the dialog closes, the caption is recounted from APPOINT_NOTES for the
                ' same parent ID.
                mnuNotes2.Text = "Notes: " & AdoGetRowCount("SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lParentID)
            Else
                ' The task branch uses TASK_NOTES with TN_ columns and refreshes the same menu
                ' caption.
                If lstList3.SelectedIndices.Count = 0 Then frmAppointNotes.Dispose() : Exit Sub 'None selected
                lParentID = CInt(GetSelectedLVIKey(lstList3))
                lSavedOID = lParentID
                frmAppointNotes.sNoteSQL = "SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" & lParentID
                frmAppointNotes.sNoteTable = "TASK_NOTES"
                frmAppointNotes.sNoteFldID = "TN_ID"
                frmAppointNotes.sNoteFldSubject = "TN_SUBJECT"
                frmAppointNotes.sNoteFldDate = "TN_DATE"
                frmAppointNotes.sNoteFldNote = "TN_NOTE"
                frmAppointNotes.sNoteFldFile = "TN_FILE"
                frmAppointNotes.sNoteFldParent = "TN_TASK_ID"
                frmAppointNotes.lNoteValParent = lParentID
                frmAppointNotes.ShowDialog()
                frmAppointNotes.Dispose()
                frmAppointNotes = Nothing
                clsSysAPI.SetForegroundWindow(lHWndCurrent)
                clsSysAPI.SetActiveWindow(lHWndCurrent)
                mnuNotes2.Text = "Notes: " & AdoGetRowCount("SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" & lParentID)
            End If

        Catch ex As Exception
            MsgBox("Error showing notes: " & ex.Message)
        End Try

    End Sub
    '==============================================================================================================
    '==============================================================================================================
End Class
