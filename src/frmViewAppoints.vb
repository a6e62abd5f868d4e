''' <summary>
''' Lists the appointments linked to one parent record, lets the user edit each link's role and
''' status, and opens child screens for that appointment's contacts, notes, documents and calls. The
''' caller sets the table name, column names, listing query and parent key value in the public
''' fields before the form loads, and every query and insert here is built from them. Selecting a
''' row loads its link into the combos and sets lAppointID. Each action saves pending edits through
''' SaveAsNeeded before acting on that shared ID, and afterwards refreshes the list or the link
''' counts. The appointments themselves are read from and created in the Pocket Outlook store
''' through pOLA, while only the link rows live in the database table.
''' </summary>
Public Class frmViewAppoints

    ''' <summary>
    ''' Listing query handed to PopulateAppointsList. It and the table and column names below must
    ''' be set by the caller before Load, since Load runs QueryRS with them.
    ''' </summary>
    Public sAppointSQL As String
    Public sAppointTable As String
    Public sAppointFldID As String
    Public sAppointFldPK As String
    Public sAppointFldRole As String
    Public sAppointFldStatus As String
    Public sAppointFldParent As String


    ''' <summary>
    ''' Key of the owning record; every link row this form reads, writes or deletes is filtered on
    ''' or stamped with this value in sAppointFldParent.
    ''' </summary>
    Public lAppointValParent As Integer

    ''' <summary>
    ''' Dirty flag. It is set by either combo's SelectedIndexChanged and cleared after loads and
    ''' saves, so SaveAsNeeded only writes when the user changed role or status.
    ''' </summary>
    Dim bUpdated As Boolean
    ''' <summary>
    ''' True once QueryRS has filled the list. RefreshForm only repopulates when it is set, and
    ''' Closing clears it.
    ''' </summary>
    Dim bInited As Boolean

    ''' <summary>
    ''' Pocket Outlook Oid of the selected appointment, also stored in sAppointFldID. It is 0 before
    ''' any selection and after the last link is removed.
    ''' </summary>
    Dim lAppointID As Integer

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because it reads the designer-created labels' positions
        ' and text and then replaces them.
        Call InitLabels()
        ' Add any initialization after the InitializeComponent() call.
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' Swaps a designer Label for a clickable clsLabel with the same bounds and text, routes its
    ''' labelClick to lblclick, and removes and disposes the original. The new label is added before
    ''' the old one is removed, so the layout never shows a gap.
    ''' </summary>
    Private Sub SetupLabel(ByRef lbl1 As SolviRa.clsLabel, ByRef lblOrig As System.Windows.Forms.Label)
        Me.Controls.Add(lbl1)
        lblOrig.Visible = False
        With lbl1
            .Left = lblOrig.Left
            .Top = lblOrig.Top
            .Width = lblOrig.Width
            .Height = lblOrig.Height
            .Text = lblOrig.Text
            .ForeColor = System.Drawing.Color.Blue
            .BackColor = clrEditable3
        End With
        AddHandler lbl1.labelClick, AddressOf lblclick
        Me.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub

    ''' <summary>
    ''' Creates the four link labels (contacts, notes, documents, calls). Their text is later
    ''' overwritten by SetupLinksMenu with counts, e.g. "Notes: 3".
    ''' </summary>
    Private Sub InitLabels()
        lblContact = New SolviRa.clsLabel()
        SetupLabel(lblContact, _lblContacts)
        lblNote = New SolviRa.clsLabel()
        SetupLabel(lblNote, _lblNotes)
        lblDoc = New SolviRa.clsLabel()
        SetupLabel(lblDoc, _lblDocs)
        lblCall = New SolviRa.clsLabel()
        SetupLabel(lblCall, _lblCalls)
    End Sub

    ''' <summary>
    ''' Highlighting uses yellow with a border. Un-highlighting restores the form's back colour,
    ''' which Load sets to clrEditable3, the same colour SetupLabel gives the labels initially.
    ''' </summary>
    Private Sub HiliteLabel(ByRef lbl As clsLabel, ByVal bHilite As Boolean)
        If bHilite Then
            lbl.BackColor = System.Drawing.Color.Yellow
            lbl.ForeColor = System.Drawing.Color.Blue
            lbl.BorderStyle = BorderStyle.FixedSingle
        Else
            lbl.BackColor = Me.BackColor
            lbl.ForeColor = System.Drawing.Color.Blue
            lbl.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Dispatches a link-label click by text prefix. The text always begins with the link kind
    ''' followed by a count, so "Documents: 2" matches "Documents" whatever the count is.
    ''' </summary>
    Private Sub lblclick(ByVal lbl As Object, ByVal e As EventArgs)
        Try
            Dim newlbl As SolviRa.clsLabel = CType(lbl, SolviRa.clsLabel)

            HiliteLabel(newlbl, True)
            ' Pumps messages so the yellow highlight is painted before the modal child screen
            ' blocks the UI thread. The second DoEvents does the same for the un-highlight after
            ' the screen closes.
            System.Windows.Forms.Application.DoEvents()

            If newlbl.Text.StartsWith("Contacts") Then
                btnViewContacts_Click()
            ElseIf newlbl.Text.StartsWith("Notes") Then
                btnViewNotes_Click()
            ElseIf newlbl.Text.StartsWith("Documents") Then
                btnViewDocs_Click()
            ElseIf newlbl.Text.StartsWith("Calls") Then
                btnViewCalls_Click()
            End If

            HiliteLabel(newlbl, False)
            System.Windows.Forms.Application.DoEvents()
            newlbl = Nothing
        Catch ex As System.Exception
            MsgBox("Error showing screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list and reselects lAppointID; on first load that is 0, so no row may match. When
    ''' the parent has no linked appointments yet, it immediately opens the chooser so the user can
    ''' add one.
    ''' </summary>
    Public Sub QueryRS()

        PopulateAppointsList(lstListAppoints, sAppointSQL, sAppointFldID, sAppointTable, sAppointFldPK)
        SetListViewSelection(lstListAppoints, CStr(lAppointID))
        ' Reset after populating because reselection can raise SelectedIndexChanged, and the combo
        ' changes made there would otherwise leave the form marked dirty.
        bUpdated = False
        bInited = True
        If lstListAppoints.Items.Count = 0 Then
            btnAddAppoints_Click()
        End If

    End Sub

    ''' <summary>
    ''' Links an existing appointment chosen in frmChooseAppoints to the parent by inserting a link
    ''' row with role 1 and status 1. Those values are "Participant" and "Needs Action" in the combo
    ''' lists built in Load.
    ''' </summary>
    Private Sub btnAddAppoints_Click()

        Try
            If RequestProcessesStop() Then Exit Sub
            SaveAsNeeded()

            ' The active window is captured before the modal chooser opens and is forced back to
            ' the foreground afterwards. The same pattern surrounds every child screen and Outlook
            ' display in this form.
            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()

            Dim newForm As New frmChooseAppoints
            newForm.ShowDialog()

            ' Read after ShowDialog returns. A value of 0 is treated as "nothing chosen" by the
            ' test below.
            Dim iAppointToAdd As Integer = iChosenID

            Dim bFound As Boolean = False
            Dim i As Integer
            Dim iReturn As Integer

            ' Duplicate check against the last list column, which Load defines as the zero-width
            ' ID column. Choosing an appointment already linked therefore writes nothing but still
            ' refreshes the list.
            For i = 0 To lstListAppoints.Items.Count - 1
                If CType(lstListAppoints.Items(i).SubItems(lstListAppoints.Columns.Count - 1).Text, Integer) = iAppointToAdd Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound And iAppointToAdd <> 0 Then
                ' The new primary key comes from AdoGetID for this table and is not supplied by
                ' the chooser.
                Dim lID As Integer = AdoGetID(sAppointTable)
                Dim strSQL As String = "INSERT INTO " & sAppointTable & "(" & sAppointFldPK & ", " & sAppointFldParent & ", " & sAppointFldID & ", " & sAppointFldRole & ", " & sAppointFldStatus & ") VALUES (" & lID & ", " & lAppointValParent & ", " & iAppointToAdd & ", 1, 1)"
                AdoUpdate(strSQL)
            End If

            newForm.Dispose()
            newForm = Nothing

            iReturn = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            PopulateAppointsList(lstListAppoints, sAppointSQL, sAppointFldID, sAppointTable, sAppointFldPK)
            SetListViewSelection(lstListAppoints, CStr(lAppointID))
        Catch ex As System.Exception
            MsgBox("Error adding appointment: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Removes only the link row for the selected appointment under this parent; the appointment
    ''' itself stays in Pocket Outlook. The SQL uses lAppointID, so it relies on the selection
    ''' handler having set it for the selected row.
    ''' </summary>
    Private Sub btnDeleteAppoint_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            Dim s As String = "Are you sure you want to delete link to appointment '" & lstListAppoints.Items(lstListAppoints.SelectedIndices(0)).Text & "'?"
            If ShowConfirm(s) Then
                Dim strSQL As String = "DELETE FROM " & sAppointTable & " WHERE " & sAppointFldParent & "=" & lAppointValParent & " And " & sAppointFldID & "=" & lAppointID
                AdoUpdate(strSQL)
                txtSubject.Text = ""
                cmbRole.SelectedIndex = -1
                cmbStatus.SelectedIndex = -1
                ' Clearing the combos above raises their SelectedIndexChanged handlers, which set
                ' the dirty flag; resetting it here keeps SaveAsNeeded from writing the cleared
                ' values back.
                bUpdated = False
                lstListAppoints.Items.RemoveAt(lstListAppoints.SelectedIndices(0))
                If lstListAppoints.Items.Count <> 0 Then
                    ' Selecting the first remaining row raises SelectedIndexChanged, which loads
                    ' that link's details and counts. With no rows left, the ID is zeroed and
                    ' SetupLinksMenu shows all counts as 0, because nothing is selected.
                    lstListAppoints.Items(0).Selected = True
                Else
                    lAppointID = 0
                    SetupLinksMenu()
                End If
            End If

        Catch ex As System.Exception
            MsgBox("Error deleting appointment: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates a new Pocket Outlook appointment, shows it to the user, then links its Oid to the
    ''' parent with role 1 and status 1 and reselects it in the refreshed list.
    ''' </summary>
    Private Sub btnNewAppoint_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            SaveAsNeeded()

            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()
            Dim appt As InTheHand.PocketOutlook.Appointment

            appt = Nothing
            ' The appointment object is disposed in Finally whether or not creation succeeds. Only
            ' the Oid survives this block, kept in lAppointID.
            Try
                appt = pOLA.CreateAppointment
                appt.Display()
                ' If creation fails, the message is shown and no link row is written.
                lAppointID = appt.Oid
            Catch ex As System.Exception
                MsgBox("Error creating appointment: " & ex.Message)
                Exit Sub
            Finally
                If Not (appt Is Nothing) Then
                    appt.Dispose()
                End If
                appt = Nothing
            End Try

            Dim iReturn As Integer
            iReturn = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            'for the insert
            Dim rs As InTheHand.Data.Adoce.Recordset
            Dim strSQL As String
            ' Looks for an existing link for this parent and Oid. If one exists, that row is
            ' overwritten, including a new primary key; otherwise a new row is added.
            strSQL = "SELECT * FROM " & sAppointTable & " WHERE " & sAppointFldParent & "=" & lAppointValParent & " AND " & sAppointFldID & "=" & lAppointID
            rs = AdoSelectDyn(strSQL)
            If rs.EOF Then rs.AddNew()
            rs.Fields(sAppointFldPK).Value = AdoGetID(sAppointTable)
            rs.Fields(sAppointFldID).Value = lAppointID
            rs.Fields(sAppointFldParent).Value = lAppointValParent
            rs.Fields(sAppointFldRole).Value = 1
            rs.Fields(sAppointFldStatus).Value = 1
            rs.Update()
            rs.Close()
            rs = Nothing

            PopulateAppointsList(lstListAppoints, sAppointSQL, sAppointFldID, sAppointTable, sAppointFldPK)
            SetListViewSelection(lstListAppoints, CStr(lAppointID))
        Catch ex As System.Exception
            MsgBox("Error creating appointment: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected appointment in Pocket Outlook. If it cannot be loaded by its Oid, the
    ''' link row is deleted as dangling, and the list is repopulated in either case so a removed
    ''' link disappears.
    ''' </summary>
    Private Sub btnViewAppoint_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            Dim lWndHandle As IntPtr
            Dim appt As InTheHand.PocketOutlook.Appointment
            lWndHandle = clsSysAPI.GetActiveWindow()

            appt = Nothing
            Try
                appt = CType(pOLA.GetItemFromOid(lAppointID, InTheHand.PocketOutlook.ItemType.Appointment), InTheHand.PocketOutlook.Appointment)
                appt.Display()
                Dim iReturn As Integer
                iReturn = clsSysAPI.SetForegroundWindow(lWndHandle)
                clsSysAPI.SetActiveWindow(lWndHandle)
            Catch ex As System.Exception
                MsgBox("Error finding appointment " & lAppointID & ": " & ex.Message)
                Dim strSQL As String = "DELETE FROM " & sAppointTable & " WHERE " & sAppointFldParent & "=" & lAppointValParent & " And " & sAppointFldID & "=" & lAppointID
                AdoUpdate(strSQL)
            Finally
                If Not (appt Is Nothing) Then
                    appt.Dispose()
                End If
                appt = Nothing
            End Try

            PopulateAppointsList(lstListAppoints, sAppointSQL, sAppointFldID, sAppointTable, sAppointFldPK)
            SetListViewSelection(lstListAppoints, CStr(lAppointID))
        Catch ex As System.Exception
            MsgBox("Error showing details: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the calls screen modally, configured to the APPOINT_CALLS table and its columns with
    ''' lAppointID as parent. On return, the calls count is requeried so the menu and label reflect
    ''' any calls added or removed.
    ''' </summary>
    Private Sub btnViewCalls_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub


            SaveAsNeeded()

            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()

            Dim newForm As New frmViewCalls
            ' Cleared before the public fields are set. The child form's fields have the same
            ' pattern as this form's, so they must be assigned before ShowDialog triggers its
            ' Load.
            newForm.ResetInited()
            newForm.sCallSQL = "SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lAppointID
            newForm.sCallTable = "APPOINT_CALLS"
            newForm.sCallFldID = "AC_ID"
            newForm.sCallFldSubject = "AC_SUBJECT"
            newForm.sCallFldDate = "AC_DATE"
            newForm.sCallFldNote = "AC_DETAILS"
            newForm.sCallFldFile = "AC_FILE"
            newForm.sCallFldOpen = "AC_OPEN"
            newForm.sCallFldParent = "AC_APPOINT_ID"
            newForm.lCallValParent = lAppointID

            newForm.ShowDialog()
            newForm.Dispose()
            newForm = Nothing


            Dim iReturn As Int32 = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            mnuCalls.Text = "Calls: " & AdoGetRowCount("SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lAppointID)
            lblCall.Text = mnuCalls.Text

        Catch ex As System.Exception
            MsgBox("Error showing calls: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as btnViewCalls_Click, against APPOINTS_CONTACTS with AC_CONTACT_ID as the linked
    ''' ID and AC_ID as the key.
    ''' </summary>
    Private Sub btnViewContacts_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub


            SaveAsNeeded()

            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()

            Dim newForm As New frmViewContacts
            newForm.ResetInited()
            newForm.sContactSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lAppointID
            newForm.sContactTable = "APPOINTS_CONTACTS"
            newForm.sContactFldID = "AC_CONTACT_ID"
            newForm.sContactFldPK = "AC_ID"
            newForm.sContactFldNote = "AC_NOTE"
            newForm.sContactFldParent = "AC_APPOINT_ID"
            newForm.lContactValParent = lAppointID

            newForm.ShowDialog()
            newForm.Dispose()
            newForm = Nothing

            Dim iReturn As Int32 = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            mnuContacts.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lAppointID)
            lblContact.Text = mnuContacts.Text

        Catch ex As System.Exception
            MsgBox("Error showing contacts: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as btnViewCalls_Click, against APPOINT_DOCS keyed by AD_APPOINT_ID.
    ''' </summary>
    Private Sub btnViewDocs_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub


            SaveAsNeeded()

            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()

            Dim newForm As New frmViewDocs
            newForm.ResetInited()
            newForm.sDocSQL = "SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lAppointID
            newForm.sDocTable = "APPOINT_DOCS"
            newForm.sDocFldID = "AD_ID"
            newForm.sDocFldURL = "AD_URL"
            newForm.sDocFldDesc = "AD_DESC"
            newForm.sDocFldDate = "AD_DATE"
            newForm.sDocFldParent = "AD_APPOINT_ID"
            newForm.lDocValParent = lAppointID

            newForm.ShowDialog()
            newForm.Dispose()
            newForm = Nothing

            Dim iReturn As Int32 = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            mnuDocs.Text = "Documents: " & AdoGetRowCount("SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lAppointID)
            lblDoc.Text = mnuDocs.Text

        Catch ex As System.Exception
            MsgBox("Error showing documents: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as btnViewCalls_Click, against APPOINT_NOTES keyed by AN_APPOINT_ID.
    ''' </summary>
    Private Sub btnViewNotes_Click()
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub


            SaveAsNeeded()

            Dim lWndHandle As IntPtr = clsSysAPI.GetActiveWindow()

            Dim newForm As New frmViewNotes
            newForm.ResetInited()
            newForm.sNoteSQL = "SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lAppointID
            newForm.sNoteTable = "APPOINT_NOTES"
            newForm.sNoteFldID = "AN_ID"
            newForm.sNoteFldSubject = "AN_SUBJECT"
            newForm.sNoteFldDate = "AN_DATE"
            newForm.sNoteFldNote = "AN_NOTE"
            newForm.sNoteFldFile = "AN_FILE"
            newForm.sNoteFldParent = "AN_APPOINT_ID"
            newForm.lNoteValParent = lAppointID

            newForm.ShowDialog()
            newForm.Dispose()
            newForm = Nothing

            Dim iReturn As Int32 = clsSysAPI.SetForegroundWindow(lWndHandle)
            clsSysAPI.SetActiveWindow(lWndHandle)

            mnuNotes.Text = "Notes: " & AdoGetRowCount("SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lAppointID)
            lblNote.Text = mnuNotes.Text

        Catch ex As System.Exception
            MsgBox("Error showing notes: " & ex.Message)
        End Try
    End Sub


    Private Sub frmViewAppoints_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' When RequestProcessesStop returns True, the close is cancelled and nothing is saved.
            If RequestProcessesStop() Then e.Cancel = True : Exit Sub
            SaveAsNeeded()
            bInited = False
        Catch ex As System.Exception
            MsgBox("Error closing appointments screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the list columns and the role and status choices, then loads data through QueryRS.
    ''' The columns must exist first, because btnAddAppoints_Click reads the last column as the ID.
    ''' </summary>
    Private Sub frmViewAppoints_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            With lstListAppoints
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True

                ' Widths are fractions of the list width. For a 240-pixel list, Subject gets
                ' 240*5.7/10 = 136.8, and the hidden ID column gets 0.
                .Columns.Add(New ColHeader("Subject", .Width * 5.7 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Starts", .Width * 4 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("Ends", .Width * 1.7 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With


            Me.BackColor = clrEditable3
            bUpdated = False
            bInited = False

            cmbRole.Items.Clear()
            ' ItemData values are what SaveAsNeeded stores and what SetComboListIndex matches when
            ' a link is loaded. Value 1 here is also the default written on insert and when
            ' nothing is selected.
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
        Catch ex As System.Exception
            MsgBox("Error loading appointments screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the editors and dirty flag. It only requeries the list once QueryRS has run, so it
    ''' does nothing to the list before Load.
    ''' </summary>
    Private Sub RefreshForm()
        txtSubject.Text = ""
        cmbRole.SelectedIndex = -1
        cmbStatus.SelectedIndex = -1
        bUpdated = False
        If bInited Then
            PopulateAppointsList(lstListAppoints, sAppointSQL, sAppointFldID, sAppointTable, sAppointFldPK)
            SetListViewSelection(lstListAppoints, CStr(lAppointID))
        End If
    End Sub

    ''' <summary>
    ''' Writes the role and status combos to the existing link row for lAppointID under this parent.
    ''' If no such row exists, nothing is written. The flag is cleared before the write, so if the
    ''' update throws, the edit is not retried by later calls.
    ''' </summary>
    Private Sub SaveAsNeeded()
        If Not bUpdated Then Exit Sub

        bUpdated = False

        Dim rs As InTheHand.Data.Adoce.Recordset
        Dim strSQL As String
        strSQL = "SELECT * FROM " & sAppointTable & " WHERE " & sAppointFldID & "=" & lAppointID & " AND " & sAppointFldParent & "=" & lAppointValParent
        rs = AdoSelectDyn(strSQL)
        If Not rs.EOF Then
            Dim l As MyList
            ' An unselected combo (index -1) is stored as 1 rather than left unchanged.
            If cmbRole.SelectedIndex >= 0 Then
                l = CType(cmbRole.Items(cmbRole.SelectedIndex), MyList)
                rs.Fields(sAppointFldRole).Value = l.ItemData
                l = Nothing
            Else
                rs.Fields(sAppointFldRole).Value = 1
            End If
            If cmbStatus.SelectedIndex >= 0 Then
                l = CType(cmbStatus.Items(cmbStatus.SelectedIndex), MyList)
                rs.Fields(sAppointFldStatus).Value = l.ItemData
                l = Nothing
            Else
                rs.Fields(sAppointFldStatus).Value = 1
            End If
            rs.Update()
        End If
        rs.Close()
        rs = Nothing

    End Sub

    Public Sub ResetInited()
        bInited = False
    End Sub

    ''' <summary>
    ''' Shows per-kind link counts for the selected appointment in both the menu items and the
    ''' clickable labels. With no selection, it shows zeros without querying.
    ''' </summary>
    Private Sub SetupLinksMenu()
        If lstListAppoints.SelectedIndices.Count = 0 Then
            mnuContacts.Text = "Contacts: 0"
            mnuCalls.Text = "Calls: 0"
            mnuNotes.Text = "Notes: 0"
            mnuDocs.Text = "Documents: 0"
        Else
            mnuContacts.Text = "Contacts: " & AdoGetRowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lAppointID)
            mnuCalls.Text = "Calls: " & AdoGetRowCount("SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lAppointID)
            mnuNotes.Text = "Notes: " & AdoGetRowCount("SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lAppointID)
            mnuDocs.Text = "Documents: " & AdoGetRowCount("SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lAppointID)
        End If
        lblContact.Text = mnuContacts.Text
        lblCall.Text = mnuCalls.Text
        lblNote.Text = mnuNotes.Text
        lblDoc.Text = mnuDocs.Text
        ' Forces an immediate repaint so the new counts appear even while other work keeps the UI
        ' thread busy.
        lblContact.Refresh()
        lblCall.Refresh()
        lblNote.Refresh()
        lblDoc.Refresh()
    End Sub

#Region " Menu Events "
    Private Sub mnuView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuView.Click
        btnViewAppoint_Click()
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        btnAddAppoints_Click()
    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        btnNewAppoint_Click()
    End Sub

    Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
        btnDeleteAppoint_Click()
    End Sub
#End Region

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

#Region " Row Events "
    Private Sub cmbRole_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbRole.SelectedIndexChanged
        bUpdated = True
    End Sub

    Private Sub cmbStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbStatus.SelectedIndexChanged
        bUpdated = True
    End Sub

    ''' <summary>
    ''' Runs when the selection changes. It saves pending edits before lAppointID is replaced,
    ''' because SaveAsNeeded writes to whichever appointment lAppointID names. If the handler ran
    ''' after the switch, the old edits would land on the newly selected link.
    ''' </summary>
    Private Sub lstListAppoints_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstListAppoints.SelectedIndexChanged
        Try
            If lstListAppoints.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() Then Exit Sub
            SaveAsNeeded()

            ' The key comes from the selected list item and is treated as the Pocket Outlook Oid
            ' for the lookups below.
            lAppointID = CType(GetSelectedLVIKey(lstListAppoints), Integer)
            Dim rs As InTheHand.Data.Adoce.Recordset
            Dim strSQL As String
            strSQL = "SELECT * FROM " & sAppointTable & " WHERE " & sAppointFldID & "=" & lAppointID & " AND " & sAppointFldParent & "=" & lAppointValParent
            rs = AdoSelect(strSQL)
            If Not rs.EOF Then
                ' Setting the combos raises their SelectedIndexChanged handlers and marks the form
                ' dirty. The dirty flag is reset after this block so merely viewing a link does
                ' not trigger a save.
                SetComboListIndex(cmbRole, CType(rs.Fields(sAppointFldRole).Value, Integer))
                SetComboListIndex(cmbStatus, CType(rs.Fields(sAppointFldStatus).Value, Integer))
                Dim appt As InTheHand.PocketOutlook.Appointment
                appt = Nothing
                Try
                    appt = CType(pOLA.GetItemFromOid(lAppointID, InTheHand.PocketOutlook.ItemType.Appointment), InTheHand.PocketOutlook.Appointment)
                    txtSubject.Text = GetAppointDesc(appt)
                Catch ex As System.Exception
                    MsgBox("Error finding appointment " & lAppointID & ": " & ex.Message)
                    ' An Oid that Pocket Outlook cannot resolve has its link deleted here. The
                    ' list is not repopulated in this handler, so the row stays visible until the
                    ' next refresh.
                    Dim strSQL2 As String = "DELETE FROM " & sAppointTable & " WHERE " & sAppointFldParent & "=" & lAppointValParent & " And " & sAppointFldID & "=" & lAppointID
                    AdoUpdate(strSQL2)
                Finally
                    If Not (appt Is Nothing) Then
                        appt.Dispose()
                    End If
                    appt = Nothing
                End Try
            Else
                cmbRole.SelectedIndex = -1
                cmbStatus.SelectedIndex = -1
                txtSubject.Text = ""
            End If
            bUpdated = False
            rs.Close()
            rs = Nothing

            SetupLinksMenu()
        Catch ex As System.Exception
            MsgBox("Error selecting appointment: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves as soon as the combo loses focus, so an edit is stored even if the user never changes
    ''' rows or closes the form.
    ''' </summary>
    Private Sub cmbRole_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRole.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As System.Exception
            MsgBox("Error saving role: " & ex.Message)
        End Try
    End Sub

    Private Sub cmbStatus_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStatus.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As System.Exception
            MsgBox("Error saving status: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "List Menu Events"
    Private Sub mnuListView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListView.Click
        btnViewAppoint_Click()
    End Sub

    Private Sub mnuListAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListAdd.Click
        btnAddAppoints_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        btnNewAppoint_Click()
    End Sub

    Private Sub mnuListRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListRemove.Click
        btnDeleteAppoint_Click()
    End Sub

    Private Sub mnuListContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListContacts.Click
        btnViewContacts_Click()
    End Sub

    Private Sub mnuListCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListCalls.Click
        btnViewCalls_Click()
    End Sub

    Private Sub mnuListNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNotes.Click
        btnViewNotes_Click()
    End Sub

    Private Sub mnuListDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListDocs.Click
        btnViewDocs_Click()
    End Sub

#End Region

    Private Sub lstListAppoints_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListAppoints.ItemActivate
        btnViewAppoint_Click()
    End Sub

    ''' <summary>
    ''' Sorts by the clicked column. The ColHeader data types set in Load (string, date, integer)
    ''' are available to SortListOnColumn for that column.
    ''' </summary>
    Private Sub lstListAppoints_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstListAppoints.ColumnClick
        SortListOnColumn(lstListAppoints, e.Column)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuHelp.Click
        ' Uses the form caption as the help key, with an empty second argument.
        ShowHelp(Text, "")
    End Sub
End Class
