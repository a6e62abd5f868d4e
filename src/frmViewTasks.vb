' Lists the Pocket Outlook tasks linked to one parent record and edits each link's role and
' status. The caller sets the public sTask* fields and lTaskValParent before the form loads,
' because the Load handler calls QueryRS, which fills the list from them. Selecting a row stores
' the task's Oid in lTaskID, loads role and status from the link table and the subject from pOLA.
' Combo changes only set bUpdated; SaveAsNeeded writes them back before any action that changes
' the selection, opens another form or closes this one. Menus and clickable labels open child
' forms scoped to lTaskID, then refresh the item counts shown on those menus and labels.
Imports System.Math
Imports InTheHand.PocketOutlook
Imports InTheHand.Data.Adoce

Public Class frmViewTasks
	''' <summary>
	''' The caller sets these before the form is shown: the list query, the link table and its
	''' column names. They are joined into every SELECT, INSERT and DELETE built below.
	''' </summary>
	Public sTaskSQL As String
	Public sTaskTable As String
	Public sTaskFldID As String
	Public sTaskFldPK As String
	Public sTaskFldRole As String
	Public sTaskFldStatus As String
	Public sTaskFldParent As String
	''' <summary>
	''' Parent key value written into each new link row and used in every WHERE clause, so the form
	''' only touches links belonging to this parent.
	''' </summary>
	Public lTaskValParent As Integer
	''' <summary>
	''' Set by the combo SelectedIndexChanged handlers and cleared once SaveAsNeeded has run or the
	''' combos have been reloaded from the database.
	''' </summary>
	Dim bUpdated As Boolean
	''' <summary>
	''' True only after QueryRS has run; RefreshForm repopulates the list only while this is set.
	''' </summary>
	Dim bInited As Boolean
	''' <summary>
	''' Oid of the selected Pocket Outlook task, used both to fetch it from pOLA and as the task ID
	''' in link tables; stays 0 until a row is selected and returns to 0 when the last link is
	''' removed.
	''' </summary>
	Dim lTaskID As Integer
    ''' <summary>
    ''' Clickable labels created in code that take the place of the designer labels; lblclick picks
    ''' an action from the start of their text.
    ''' </summary>
    Friend WithEvents lblContact As clsLabel
    Friend WithEvents lblNote As clsLabel
    Friend WithEvents lblDoc As clsLabel
    Friend WithEvents lblCall As clsLabel

	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' Must follow InitializeComponent, because InitLabels copies position and text from the
		' designer labels that it creates.
		InitLabels()
		ResizeFormToFitScreen(Me)
	End Sub

    ''' <summary>
    ''' Puts lbl1 where lblOrig was, with the same size and text, wires its click to lblclick, then
    ''' removes and disposes the original so only the clickable copy remains.
    ''' </summary>
    Private Sub SetupLabel(ByRef lbl1 As clsLabel, ByRef lblOrig As Label)
        Me.Controls.Add(lbl1)
        lblOrig.Visible = False

        With lbl1
            .Left = lblOrig.Left
            .Top = lblOrig.Top
            .Width = lblOrig.Width
            .Height = lblOrig.Height
            .Text = lblOrig.Text
            .ForeColor = Color.Blue
            .BackColor = clrEditable3
        End With

        AddHandler lbl1.labelClick, AddressOf lblclick
        Me.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub

    Private Sub InitLabels()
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
    ''' Yellow with a border marks the label whose child form is open; switching it off restores the
    ''' form's own back colour, which the Load handler sets to clrEditable3.
    ''' </summary>
    Private Sub HiliteLabel(ByRef lbl As clsLabel, ByVal bHilite As Boolean)
        If bHilite Then
            lbl.BackColor = Drawing.Color.Yellow
            lbl.ForeColor = Drawing.Color.Blue
            lbl.BorderStyle = BorderStyle.FixedSingle
        Else
            lbl.BackColor = Me.BackColor
            lbl.ForeColor = Drawing.Color.Blue
            lbl.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Shared click handler for all four labels. It dispatches on the text prefix, so the texts set
    ''' in SetupLinksMenu and the view handlers must keep starting with "Contacts", "Notes",
    ''' "Documents" or "Calls".
    ''' </summary>
    Private Sub lblclick(ByVal lbl As Object, ByVal e As System.EventArgs)
        Try
            Dim tmpLbl As clsLabel
            tmpLbl = CType(lbl, clsLabel)

            HiliteLabel(tmpLbl, True)
            ' Lets the highlight paint before the modal child form opens and blocks the message
            ' loop.
            Application.DoEvents()

            If tmpLbl.Text.StartsWith("Contacts") Then
                btnViewContacts_Click()
            ElseIf tmpLbl.Text.StartsWith("Notes") Then
                btnViewNotes_Click()
            ElseIf tmpLbl.Text.StartsWith("Documents") Then
                btnViewDocs_Click()
            ElseIf tmpLbl.Text.StartsWith("Calls") Then
                btnViewCalls_Click()
            End If

            ' Runs after the child form has closed, because each view handler shows its form with
            ' ShowDialog.
            HiliteLabel(tmpLbl, False)
            Application.DoEvents()
            tmpLbl = Nothing
        Catch ex As Exception
            MsgBox("Error showing screen: " & ex.Message)
        End Try
    End Sub

	''' <summary>
	''' Fills the list from sTaskSQL and reselects lTaskID, which is 0 on first load, so no row is
	''' chosen at first.
	''' </summary>
	Public Sub QueryRS()
		PopulateTasksList(lstListAppoints, sTaskSQL, sTaskFldID, sTaskTable, sTaskFldPK)
		SetListViewSelection(lstListAppoints, CStr(lTaskID))
		' Clears any edit flag raised while the list was being filled, then marks the form
		' initialised.
		bUpdated = False
		bInited = True
		If lstListAppoints.Items.Count = 0 Then
			' We should automatically add task on form load if required
			btnAddTasks_Click()
		End If
	End Sub

	''' <summary>
	''' Lets the user pick an existing task and links it to the parent unless it is already linked
	''' or nothing was picked.
	''' </summary>
	Private Sub btnAddTasks_Click()
		Dim iForegroundWindow, rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr
		Dim frmChoose As frmChooseTasks
        Try
            ' When RequestProcessesStop returns True the action is abandoned; every other action
            ' handler and the Closing handler follow the same rule.
            If RequestProcessesStop() Then Exit Sub

            ' Saves pending role and status edits for the current row before the dialog takes
            ' focus.
            SaveAsNeeded()
            ' The active window is saved so focus can be handed back to this form once the dialog
            ' closes.
            rValActiveWindow = GetActiveWindow()
            frmChoose = New frmChooseTasks
            frmChoose.ShowDialog()

            ' iChosenID is read after the dialog closes; a value of 0 means nothing was chosen and
            ' no link is added.
            Dim lChosenID As Integer = iChosenID
            Dim lCount As Integer
            Dim bFound As Boolean = False
            ' The last column, headed "ID" in the Load handler, is compared with the chosen ID; a
            ' match means the task is already linked, which stops a duplicate link row.
            For lCount = 0 To lstListAppoints.Items.Count - 1
                ' Check to see if this has been added already
                If CInt(lstListAppoints.Items(lCount).SubItems(lstListAppoints.Columns.Count - 1).Text) = lChosenID Then
                    bFound = True
                    Exit For
                End If
            Next

            If Not bFound And Not lChosenID = 0 Then
                ' If it has not, add it
                Dim lPKID As Integer = AdoGetID(sTaskTable)
                Dim sSQL As String
                ' The new link row gets a key from AdoGetID and role 1 and status 1, the first
                ' entries of the role and status lists filled in the Load handler.
                sSQL = "INSERT INTO " & sTaskTable & "(" & sTaskFldPK & ", " & sTaskFldParent & ", " & _
                        sTaskFldID & ", " & sTaskFldRole & ", " & sTaskFldStatus & ") VALUES (" & lPKID & ", " & _
                        lTaskValParent & ", " & lChosenID & ", " & 1 & ", " & 1 & ")"
                AdoUpdate(sSQL)
            End If

            frmChoose.Dispose()
            frmChoose = Nothing

            iForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)
            ' The list is rebuilt to show the new link, but the selection goes back to the
            ' previous lTaskID, not to the task just added.
            PopulateTasksList(lstListAppoints, sTaskSQL, sTaskFldID, sTaskTable, sTaskFldPK)
            SetListViewSelection(lstListAppoints, CStr(lTaskID))
        Catch ex As Exception
            MsgBox("Error adding task: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Removes the selected task's link row after the user confirms; the task in Pocket Outlook is
	''' left in place.
	''' </summary>
	Private Sub btnDeleteTask_Click()
        Dim bDeleted As Boolean
        Dim tmpTask As InTheHand.PocketOutlook.Task = Nothing
        Try
            If RequestProcessesStop() Then Exit Sub
            ' Nothing is removed unless a row is selected, because lTaskID names the selected
            ' task.
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub

            SaveAsNeeded()
            ' The task is fetched only so its subject can be shown in the confirmation prompt.
            tmpTask = CType(pOLA.GetItemFromOid(lTaskID, ItemType.Task), InTheHand.PocketOutlook.Task)

            Dim sPrompt As String = "Are you sure you want to delete link to task '" & tmpTask.Subject & "'?"
            bDeleted = False

            If ShowConfirm(sPrompt) Then
                Dim sSQL As String
                If bDeleted Then
                    tmpTask.Complete = True
                    tmpTask.Save()
                Else
                    ' Deletes only the link between this parent and this task.
                    sSQL = "DELETE FROM " & sTaskTable & " WHERE " & sTaskFldParent & "=" & lTaskValParent & " And " & sTaskFldID & "=" & lTaskID
                    AdoUpdate(sSQL)
                End If

                ' The deleted row's edits have no record to go to, so the pending flag is dropped
                ' rather than saved.
                bUpdated = False

                ' Refresh the screen
                If bDeleted Then
                    txtSubject.Text = GetTaskDesc(tmpTask)
                    Dim tmpLVI As ListViewItem = GetListViewItem(lstListAppoints, CStr(lTaskID))
                    If Not tmpLVI Is Nothing Then
                        tmpLVI.ImageIndex = ciIconTaskOff
                        tmpLVI = Nothing
                    End If
                Else
                    txtSubject.Text = ""
                    cmbRole.SelectedIndex = -1
                    cmbStatus.SelectedIndex = -1
                    ' The row is taken out of the list directly instead of rebuilding the whole
                    ' list.
                    lstListAppoints.Items.RemoveAt(lstListAppoints.SelectedIndices(0))
                    If lstListAppoints.Items.Count <> 0 Then
                        ' Selecting the first remaining row lets the selection handler load its
                        ' details and counts.
                        lstListAppoints.Items(0).Selected = True
                    Else
                        ' With no rows left, lTaskID goes back to 0 and SetupLinksMenu shows zero
                        ' counts, because nothing is selected.
                        lTaskID = 0
                        SetupLinksMenu()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error here, including failing to load the task by lTaskID, still deletes the
            ' link row, so a link whose task cannot be read is dropped.
            MsgBox("Error deleting task " & lTaskID & ": " & ex.Message)
            Dim sSQL As String
            sSQL = "DELETE FROM " & sTaskTable & " WHERE " & sTaskFldParent & "=" & lTaskValParent & " And " & sTaskFldID & "=" & lTaskID
            AdoUpdate(sSQL)
        Finally
            If Not tmpTask Is Nothing Then tmpTask.Dispose()
            tmpTask = Nothing
        End Try
	End Sub

	 ''' <summary>
	 ''' Creates a new Pocket Outlook task, opens it for editing and then links it to the parent
	 ''' with the default role and status.
	 ''' </summary>
	 Private Sub btnNewTask_Click()
		Dim iForegroundWindow, rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Dim rs As Recordset

        Try
            If RequestProcessesStop() Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()
            Dim tmpTask As InTheHand.PocketOutlook.Task = Nothing
            Try
                tmpTask = pOLA.CreateTask()
                tmpTask.Display()
                ' The Oid is read after Display and becomes the current selection, so the list
                ' rebuilt below reselects the new task.
                lTaskID = tmpTask.Oid
            Catch ex As Exception
                MsgBox("Error creating task: " & ex.Message)
                ' When creation fails the handler leaves before any link row is written.
                Exit Sub
            Finally
                If Not tmpTask Is Nothing Then tmpTask.Dispose()
                tmpTask = Nothing
            End Try

            iForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)

            Dim sSQL As String
            ' Looks for an existing link for this task first and adds a row only when none exists,
            ' so the same task is never linked twice under this parent.
            sSQL = "SELECT * FROM " & sTaskTable & " WHERE " & sTaskFldParent & "=" & lTaskValParent & " AND " & sTaskFldID & "=" & lTaskID
            rs = AdoSelectDyn(sSQL)
            If rs.EOF Then
                rs.AddNew()
            End If
            ' Key, task, parent, role 1 and status 1 are written whether the row is new or already
            ' existed.
            rs.Fields(sTaskFldPK).Value = AdoGetID(sTaskTable)
            rs.Fields(sTaskFldID).Value = lTaskID
            rs.Fields(sTaskFldParent).Value = lTaskValParent
            rs.Fields(sTaskFldRole).Value = 1
            rs.Fields(sTaskFldStatus).Value = 1
            rs.Update()
            rs.Close()
            rs = Nothing

            PopulateTasksList(lstListAppoints, sTaskSQL, sTaskFldID, sTaskTable, sTaskFldPK)
            SetListViewSelection(lstListAppoints, CStr(lTaskID))
        Catch ex As Exception
            MsgBox("Error creating task: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Opens the selected task in the Pocket Outlook editor and then rebuilds the list so edits to
	''' the task show up.
	''' </summary>
	Private Sub btnViewTask_Click()
		Dim tmpTask As InTheHand.PocketOutlook.Task
		Dim iForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()
            Try
                tmpTask = CType(pOLA.GetItemFromOid(lTaskID, ItemType.Task), InTheHand.PocketOutlook.Task)
                tmpTask.Display()

                iForegroundWindow = SetForegroundWindow(rValActiveWindow)
                SetActiveWindow(rValActiveWindow)
            Catch ex As Exception
                ' A task that cannot be loaded by its Oid has its link row deleted, and the
                ' rebuild below removes it from the list.
                MsgBox("Error finding task " & lTaskID & ": " & ex.Message)
                Dim sSQL As String
                sSQL = "DELETE FROM " & sTaskTable & " WHERE " & sTaskFldParent & "=" & lTaskValParent & " And " & sTaskFldID & "=" & lTaskID
                AdoUpdate(sSQL)
            Finally
                If Not tmpTask Is Nothing Then tmpTask.Dispose()
                tmpTask = Nothing
            End Try

            PopulateTasksList(lstListAppoints, sTaskSQL, sTaskFldID, sTaskTable, sTaskFldPK)
            SetListViewSelection(lstListAppoints, CStr(lTaskID))
        Catch ex As Exception
            MsgBox("Error showing details: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Opens the calls form for the selected task, then refreshes the calls count on the menu and
	''' the label.
	''' </summary>
	Private Sub btnViewCalls_Click()
		Dim frmCalls As frmViewCalls
		Dim rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()

            frmCalls = New frmViewCalls
            ' ResetInited is called before configuring the child form, which is set up through the
            ' same kind of public table and field-name members this form uses.
            frmCalls.ResetInited()
            frmCalls.sCallSQL = "SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & lTaskID
            frmCalls.sCallTable = "TASK_CALLS"
            frmCalls.sCallFldID = "TC_ID"
            frmCalls.sCallFldSubject = "TC_SUBJECT"
            frmCalls.sCallFldDate = "TC_DATE"
            frmCalls.sCallFldNote = "TC_DETAILS"
            frmCalls.sCallFldFile = "TC_FILE"
            frmCalls.sCallFldOpen = "TC_OPEN"
            frmCalls.sCallFldParent = "TC_TASK_ID"
            ' The task's Oid becomes the parent value, so calls added in the child form are stored
            ' against this task.
            frmCalls.lCallValParent = lTaskID
            frmCalls.ShowDialog()
            frmCalls.Dispose()
            frmCalls = Nothing

            rValForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)
            ' The count reruns the same query given to the child form, so it counts the rows left
            ' after the dialog closed.
            mnuCalls.Text = "Calls: " & AdoGetRowCount("SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & lTaskID)
            lblCall.Text = mnuCalls.Text
        Catch ex As Exception
            MsgBox("Error showing calls: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Same pattern as the calls form, for the contacts linked to the selected task in
	''' TASKS_CONTACTS.
	''' </summary>
	Private Sub btnViewContacts_Click()
		Dim frmContacts As frmViewContacts
		Dim rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()

            frmContacts = New frmViewContacts
            frmContacts.ResetInited()
            frmContacts.sContactSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lTaskID
            frmContacts.sContactTable = "TASKS_CONTACTS"
            frmContacts.sContactFldID = "TC_CONTACT_ID"
            frmContacts.sContactFldPK = "TC_ID"
            frmContacts.sContactFldNote = "TC_NOTE"
            frmContacts.sContactFldParent = "TC_TASK_ID"
            frmContacts.lContactValParent = lTaskID
            frmContacts.ShowDialog()
            frmContacts.Dispose()
            frmContacts = Nothing

            rValForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)
            mnuContacts.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lTaskID)
            lblContact.Text = mnuContacts.Text
        Catch ex As Exception
            MsgBox("Error showing contacts: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Same pattern, for the documents linked to the selected task in TASK_DOCS.
	''' </summary>
	Private Sub btnViewDocs_Click()
		Dim frmDocs As frmViewDocs
		Dim rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()

            frmDocs = New frmViewDocs
            frmDocs.ResetInited()
            frmDocs.sDocSQL = "SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" & lTaskID
            frmDocs.sDocTable = "TASK_DOCS"
            frmDocs.sDocFldID = "TD_ID"
            frmDocs.sDocFldURL = "TD_URL"
            frmDocs.sDocFldDesc = "TD_DESC"
            frmDocs.sDocFldDate = "TD_DATE"
            frmDocs.sDocFldParent = "TD_TASK_ID"
            frmDocs.lDocValParent = lTaskID
            frmDocs.ShowDialog()
            frmDocs.Dispose()
            frmDocs = Nothing

            rValForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)
            mnuDocs.Text = "Documents: " & AdoGetRowCount("SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" & lTaskID)
            lblDoc.Text = mnuDocs.Text
        Catch ex As Exception
            MsgBox("Error showing documents: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Same pattern, for the notes linked to the selected task in TASK_NOTES.
	''' </summary>
	Private Sub btnViewNotes_Click()
		Dim frmNotes As frmViewNotes
		Dim rValForegroundWindow As Integer
		Dim rValActiveWindow As IntPtr

        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            rValActiveWindow = GetActiveWindow()

            frmNotes = New frmViewNotes
            frmNotes.ResetInited()
            frmNotes.sNoteSQL = "SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" & lTaskID
            frmNotes.sNoteTable = "TASK_NOTES"
            frmNotes.sNoteFldID = "TN_ID"
            frmNotes.sNoteFldSubject = "TN_SUBJECT"
            frmNotes.sNoteFldDate = "TN_DATE"
            frmNotes.sNoteFldNote = "TN_NOTE"
            frmNotes.sNoteFldFile = "TN_FILE"
            frmNotes.sNoteFldParent = "TN_TASK_ID"
            frmNotes.lNoteValParent = lTaskID
            frmNotes.ShowDialog()
            frmNotes.Dispose()
            frmNotes = Nothing

            rValForegroundWindow = SetForegroundWindow(rValActiveWindow)
            SetActiveWindow(rValActiveWindow)
            mnuNotes.Text = "Notes: " & AdoGetRowCount("SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" & lTaskID)
            lblNote.Text = mnuNotes.Text
        Catch ex As Exception
            MsgBox("Error showing notes: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Sets up the list columns and the role and status lists, then loads the data through QueryRS.
	''' </summary>
	Private Sub frmViewTasks_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With lstListAppoints
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                ' Widths are tenths of the list width; for a width of 240 the Subject, Starts and
                ' Due columns come out at 137, 96 and 41 pixels.
                .Columns.Add(New ColHeader("Subject", CInt(.Width * 5.7 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Starts", CInt(.Width * 4 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("Due", CInt(.Width * 1.7 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                ' Zero-width column that holds the key btnAddTasks compares against and that is
                ' read when a row is selected.
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            Me.BackColor = clrEditable3

            bUpdated = False
            bInited = False

            cmbRole.Items.Clear()
            ' The number in each entry is the value written to the role or status field by
            ' SaveAsNeeded and read back when a row is selected.
            cmbRole.Items.Add(New MyList("Participant", 1))
            cmbRole.Items.Add(New MyList("Optional Participant", 2))
            cmbRole.Items.Add(New MyList("Observer", 3))
            cmbRole.Items.Add(New MyList("Chairman", 4))
            cmbStatus.Items.Clear()
            cmbStatus.Items.Add(New MyList("Needs Action", 1))
            cmbStatus.Items.Add(New MyList("Accepted", 2))
            cmbStatus.Items.Add(New MyList("Declined", 3))
            cmbStatus.Items.Add(New MyList("Tentative", 4))
            cmbStatus.Items.Add(New MyList("Delegated", 5))
            QueryRS()
        Catch ex As Exception
            MsgBox("Error loading tasks screen: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Clears the detail controls and rebuilds the list only once QueryRS has run.
	''' </summary>
	Private Sub RefreshForm()
		txtSubject.Text = ""
		cmbRole.SelectedIndex = -1
		cmbStatus.SelectedIndex = -1
		bUpdated = False
		If bInited Then
			PopulateTasksList(lstListAppoints, sTaskSQL, sTaskFldID, sTaskTable, sTaskFldPK)
			SetListViewSelection(lstListAppoints, CStr(lTaskID))
		End If
	End Sub

	Private Sub frmViewTasks_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Setting e.Cancel keeps the form open when RequestProcessesStop asks to stop.
            If RequestProcessesStop() Then
                e.Cancel = True
                Exit Sub
            End If

            ' Pending role and status edits are written before the form goes away.
            SaveAsNeeded()

            bInited = False
        Catch ex As Exception
            MsgBox("Error closing tasks screen: " & ex.Message)
        End Try
	End Sub

	''' <summary>
	''' Writes the combo values back to the link row of the current task, but only when a combo
	''' changed since the last save or reload.
	''' </summary>
	Private Sub SaveAsNeeded()
        If Not bUpdated Then Exit Sub
        ' The flag is cleared before the write, so if the update throws, the same edit is not
        ' written again on the next call.
        bUpdated = False

        ' First check to see if the record exists
        Dim sSQL As String
        sSQL = "SELECT * FROM " & sTaskTable & " WHERE " & sTaskFldID & "=" & lTaskID & " AND " & sTaskFldParent & "=" & lTaskValParent
        Dim rsTasks As Recordset
        rsTasks = AdoSelectDyn(sSQL)

        Dim tmpL As MyList
        ' With no matching link row, for example after it was deleted, nothing is written.
        If Not rsTasks.EOF Then
            If cmbRole.SelectedIndex >= 0 Then
                tmpL = CType(cmbRole.Items(cmbRole.SelectedIndex), MyList)
                rsTasks.Fields(sTaskFldRole).Value = tmpL.ItemData
                tmpL = Nothing
            Else
                ' With no role selected the field gets 1, the first entry of the role list; status
                ' below falls back the same way.
                rsTasks.Fields(sTaskFldRole).Value = 1
            End If

            If cmbStatus.SelectedIndex >= 0 Then
                tmpL = CType(cmbStatus.Items(cmbStatus.SelectedIndex), MyList)
                rsTasks.Fields(sTaskFldStatus).Value = tmpL.ItemData
                tmpL = Nothing
            Else
                rsTasks.Fields(sTaskFldStatus).Value = 1
            End If
            rsTasks.Update()
        End If
        rsTasks.Close()
        rsTasks = Nothing
	End Sub

	Public Sub ResetInited()
		bInited = False
	End Sub

    ''' <summary>
    ''' Sets the four count captions on the menus and copies them onto the labels, showing 0 without
    ''' querying when no row is selected.
    ''' </summary>
    Private Sub SetupLinksMenu()
        If lstListAppoints.SelectedIndices.Count = 0 Then
            mnuContacts.Text = "Contacts: " & 0
            mnuCalls.Text = "Calls: " & 0
            mnuNotes.Text = "Notes: " & 0
            mnuDocs.Text = "Documents: " & 0
        Else
            mnuContacts.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lTaskID)
            mnuCalls.Text = "Calls: " & AdoGetRowCount("SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & lTaskID)
            mnuNotes.Text = "Notes: " & AdoGetRowCount("SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" & lTaskID)
            mnuDocs.Text = "Documents: " & AdoGetRowCount("SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" & lTaskID)
        End If

        ' The labels mirror the menu text, which keeps the prefixes that lblclick dispatches on.
        lblContact.Text = mnuContacts.Text
        lblCall.Text = mnuCalls.Text
        lblNote.Text = mnuNotes.Text
        lblDoc.Text = mnuDocs.Text

        lblContact.Refresh()
        lblCall.Refresh()
        lblNote.Refresh()
        lblDoc.Refresh()
    End Sub

	''' <summary>
	''' Main menu items and the list's own menu items below only forward to the matching action
	''' handler.
	''' </summary>
	Private Sub mnuView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuView.Click
		btnViewTask_Click()
	End Sub

	Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
		btnAddTasks_Click()
	End Sub

	Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
		btnNewTask_Click()
	End Sub

	Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
		btnDeleteTask_Click()
	End Sub

	Private Sub mnuContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContacts.Click
		btnViewContacts_Click()
	End Sub

	Private Sub mnuCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalls.Click
		btnViewCalls_Click()
	End Sub

	Private Sub mnuNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNotes.Click
		btnViewNotes_Click()
	End Sub

	Private Sub mnuDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDocs.Click
		btnViewDocs_Click()
	End Sub

    ''' <summary>
    ''' Saves the previous row's edits, then loads role, status and subject for the newly selected
    ''' task.
    ''' </summary>
    Private Sub lstListAppoints_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListAppoints.SelectedIndexChanged
        Dim rs As Recordset

        Dim tmpTask As InTheHand.PocketOutlook.Task
        Try
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() Then Exit Sub

            ' Must run before lTaskID changes, because SaveAsNeeded writes to the row named by
            ' lTaskID.
            SaveAsNeeded()
            lTaskID = CInt(modUtils.GetSelectedLVIKey(lstListAppoints))

            Dim sSQL As String
            sSQL = "SELECT * FROM " & sTaskTable & " WHERE " & sTaskFldID & "=" & lTaskID & " AND " & sTaskFldParent & "=" & lTaskValParent
            ' Plain AdoSelect is used because this recordset is only read.
            rs = AdoSelect(sSQL)
            If Not rs.EOF Then
                SetComboListIndex(cmbRole, CInt(rs.Fields(sTaskFldRole).Value))
                SetComboListIndex(cmbStatus, CInt(rs.Fields(sTaskFldStatus).Value))

                tmpTask = Nothing
                Try
                    tmpTask = CType(pOLA.GetItemFromOid(lTaskID, ItemType.Task), InTheHand.PocketOutlook.Task)
                    txtSubject.Text = GetTaskDesc(tmpTask)
                Catch ex As Exception
                    MsgBox("Error finding task " & lTaskID & ": " & ex.Message)
                    sSQL = "DELETE FROM " & sTaskTable & " WHERE " & sTaskFldParent & "=" & lTaskValParent & " And " & sTaskFldID & "=" & lTaskID
                    AdoUpdate(sSQL)
                Finally
                    If Not tmpTask Is Nothing Then tmpTask.Dispose()
                    tmpTask = Nothing
                End Try
            Else
                cmbRole.SelectedIndex = -1
                cmbStatus.SelectedIndex = -1
                txtSubject.Text = ""
            End If
            ' Reloading the combos above can raise their SelectedIndexChanged handlers and mark
            ' the row as edited, so the flag is cleared after loading.
            bUpdated = False
            rs.Close()
            rs = Nothing

            SetupLinksMenu()
        Catch ex As Exception
            MsgBox("Error selecting task: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving a combo saves its change at once instead of waiting for the next action.
    ''' </summary>
    Private Sub cmbRole_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRole.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As Exception
            MsgBox("Error saving role: " & ex.Message)
        End Try
    End Sub

    Private Sub cmbStatus_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As Exception
            MsgBox("Error saving status: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuListView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListView.Click
        btnViewTask_Click()
    End Sub

    Private Sub mnuListAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListAdd.Click
        btnAddTasks_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        btnNewTask_Click()
    End Sub

    Private Sub mnuListRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListRemove.Click
        btnDeleteTask_Click()
    End Sub

    Private Sub mnuListContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListContacts.Click
        btnViewContacts_Click()
    End Sub

    Private Sub mnuListCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListCalls.Click
        btnViewCalls_Click()
    End Sub

    Private Sub mnuListDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListDocs.Click
        btnViewDocs_Click()
    End Sub

    Private Sub mnuListNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNotes.Click
        btnViewNotes_Click()
    End Sub

    ''' <summary>
    ''' Activating a row opens the task in the Pocket Outlook editor.
    ''' </summary>
    Private Sub lstListAppoints_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListAppoints.ItemActivate
        btnViewTask_Click()
    End Sub

    ''' <summary>
    ''' Any change, including one made by code, marks the row as edited for SaveAsNeeded.
    ''' </summary>
    Private Sub cmbRole_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRole.SelectedIndexChanged
        bUpdated = True
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        bUpdated = True
    End Sub

    ''' <summary>
    ''' Clicking a column header sorts the list by that column.
    ''' </summary>
    Private Sub lstListAppoints_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstListAppoints.ColumnClick
        SortListOnColumn(lstListAppoints, e.Column)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub
End Class
