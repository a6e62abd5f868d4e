' Runs the main form's startup and shutdown, the tab and menu switching, the date-range pickers
' and the profile dialog launch. The four pickers take the place of placeholder labels at load
' time, and the appointment and task lists are filled from a shared date range (dtMyPickedDate to
' dtMyPickedDate2). That range is kept in sync across tabs while bMyAction is set, which stops
' ValueChanged handlers from reacting to programmatic changes. RefreshForm fills only the tab in
' iTabPane and records it in bShownPane, so a tab is repopulated on switch only when it is stale.
' lSavedOID names an item to reselect after a refresh and is cleared afterwards.
Imports System
Imports system.IO
Imports System.Data.SqlTypes
Imports InTheHand.PocketOutlook
Imports System.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Before the modal frmProfile is shown, the selection is recorded only in the shared fields
    ''' bSelItemCompany and lSelItemOID, because frmProfile is constructed with no arguments.
    ''' Afterwards bSelItemDelete decides whether the node is updated in place or removed from view.
    ''' </summary>
    Private Sub btnViewProfile_Click()
        Try
            Dim fForm As frmProfile
            Dim lHWnd As IntPtr
            Dim oContact As Contact

            If RequestProcessesStop = True Then
                Exit Sub
            End If

            If treeProfiles.SelectedNode Is Nothing Then Exit Sub

            ' Company nodes are recognised by their icon index, not by any data on the node.
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany Then
                bSelItemCompany = True
            Else
                bSelItemCompany = False
            End If
            lSelItemOID = GetContactID(treeProfiles.SelectedNode)


            ' A company node with OID 0 has no contact behind it, and its Tag holds the company
            ' name. A contact is created here so the profile dialog has a real OID. For example, a
            ' Tag of "Acme" gives CompanyName and FileAs "Acme" with empty first and last names.
            If bSelItemCompany = True And lSelItemOID = 0 Then
                'create new company contact
                oContact = Nothing

                Try
                    oContact = pOLA.CreateContact
                    oContact.CompanyName = CStr(treeProfiles.SelectedNode.Tag)
                    oContact.FirstName = ""
                    oContact.LastName = ""
                    oContact.FileAs = oContact.CompanyName
                    ' "<All Categories>" and "<No Category>" are filter choices, not real
                    ' categories, so the new contact gets no category when either is current.
                    If sCurCategory <> "<All Categories>" And sCurCategory <> "<No Category>" Then
                        oContact.Categories = sCurCategory
                    Else
                        oContact.Categories = ""
                    End If
                    oContact.Save()

                    ' The Oid is read only after Save, once the contact has been stored.
                    lSelItemOID = oContact.Oid
                Catch ex As System.Exception
                    ' The error is reported but execution continues. If creation failed before the
                    ' Oid was read, lSelItemOID is still 0 and the check below ends the method.
                    MsgBox("Error creating company contact: " + ex.Message)
                Finally
                    If Not (oContact Is Nothing) Then
                        oContact.Dispose()
                    End If
                    oContact = Nothing
                End Try
            End If

            ' This also stops person nodes for which GetContactID returned zero or a negative
            ' value.
            If lSelItemOID <= 0 Then
                ShowError("Please select a company or individual!")
                Exit Sub
            End If

            ' The active window handle is captured before the dialog and restored after it, so
            ' focus goes back to this window rather than elsewhere.
            lHWnd = clsSysAPI.GetActiveWindow()
            Cursor.Current = Cursors.WaitCursor

            ' The wait cursor covers only the construction of frmProfile. It is reset before
            ' ShowDialog so the dialog is usable.
            fForm = New frmProfile

            Cursor.Current = Cursors.Default
            fForm.ShowDialog()
            fForm.Dispose()
            fForm = Nothing

            clsSysAPI.SetForegroundWindow(lHWnd)
            clsSysAPI.SetActiveWindow(lHWnd)

            'update node if contact still there...
            If bSelItemDelete = False Then
                UpdateCurrentNode(treeProfiles.SelectedNode)
            Else
                ' The flag is cleared so the next dialog starts fresh. The selection moves to the
                ' parent node, which is then refreshed, and counts and menus are recomputed for
                ' the new selection.
                bSelItemDelete = False

                Dim oCur As System.Windows.Forms.TreeNode
                oCur = treeProfiles.SelectedNode

                If Not (oCur Is Nothing) Then

                    treeProfiles.SelectedNode = oCur.Parent
                    RefreshCurNode()

                    SetupContactCount(treeProfiles.SelectedNode)
                    UpdateTreeMenus(treeProfiles.SelectedNode)
                End If

            End If

            FocusTreeAsNeeded()

        Catch ex As System.Exception
            MsgBox("Error showing profile: " + ex.Message)
        Finally
            ' This runs even if constructing or showing the dialog throws, so the cursor never
            ' stays as the wait cursor.
            Cursor.Current = Cursors.Default

        End Try
    End Sub


    ''' <summary>
    ''' Places the picker in the label's parent at the label's position and size, then removes and
    ''' disposes the label. Each label can therefore be replaced only once.
    ''' </summary>
    Private Sub SetupDatePicker(ByRef picker As SolviRa.DateTimePickerControl.DateTimePicker, ByRef lblOrig As System.Windows.Forms.Label)
        lblOrig.Parent.Controls.Add(picker)
        lblOrig.Visible = False
        picker.Location = lblOrig.Location
        picker.Size = lblOrig.Size
        lblOrig.Parent.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub

    ''' <summary>
    ''' m_picker2 and m_picker22 are the appointments tab's start and end dates, and m_picker3 and
    ''' m_picker32 are the tasks tab's. This must run before any tab switch or picker handler
    ''' touches them.
    ''' </summary>
    Private Sub InitDatePickers()
        m_picker2 = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker2, lblDatePicker2)
        m_picker22 = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker22, lblDatePicker22)

        m_picker3 = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker3, lblDatePicker3)
        m_picker32 = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(m_picker32, lblDatePicker32)

    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = "Smarty"
            lhIcons = Me.ilImages
            pOLA = New OutlookApplication(Me)

            ' The tab control's height at load time is kept in iTabHeight.
            iTabHeight = tabPane.Height()

            'set up date picker control
            dtMyPickedDate = DateValue(Now)
            ' DateValue strips the time, so both ends of the range start as today's date and the
            ' initial range is a single day.
            dtMyPickedDate2 = DateValue(Now)
            dtLastChangedPickedDate = Now
            InitDatePickers()

            With lstList2
                .SmallImageList = lhIcons
                .LargeImageList = lhIcons
                .FullRowSelect = True
                ' Column widths are fractions of the list width. For a width of 240 they come to
                ' CInt(136.8)=137, 96 and CInt(40.8)=41. The ID column has zero width, so it takes
                ' no visible space.
                .Columns.Add(New ColHeader("Appointment", CInt(.Width * 5.7 / 10), HorizontalAlignment.Left, True, 1))
                .Columns.Add(New ColHeader("Starts", CInt(.Width * 4 / 10), HorizontalAlignment.Left, False, 4))
                .Columns.Add(New ColHeader("Ends", CInt(.Width * 1.7 / 10), HorizontalAlignment.Left, False, 4))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, 2))
            End With
            With lstList3
                .SmallImageList = lhIcons
                .LargeImageList = lhIcons
                .FullRowSelect = True
                .Columns.Add(New ColHeader("Task", CInt(.Width * 5.7 / 10), HorizontalAlignment.Left, True, 1))
                .Columns.Add(New ColHeader("Starts", CInt(.Width * 4 / 10), HorizontalAlignment.Left, False, 4))
                .Columns.Add(New ColHeader("Due", CInt(.Width * 1.7 / 10), HorizontalAlignment.Left, False, 4))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, 2))
            End With
            With lstSearch
                .SmallImageList = lhIcons
                .LargeImageList = lhIcons
                .FullRowSelect = True
                ' Search results activate on a single tap instead of the default activation.
                .Activation = ItemActivation.OneClick
                .Columns.Add(New ColHeader("Found Item", CInt(.Width * 6.1 / 10), HorizontalAlignment.Left, False, 1))
                .Columns.Add(New ColHeader("More Info", CInt(.Width * 3.5 / 10), HorizontalAlignment.Left, False, 1))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, 2))

            End With

            tabProfiles.BackColor = clrEditable
            tabAppoints.BackColor = clrEditable
            tabTasks.BackColor = clrEditable
            tabSearch.BackColor = clrEditable

            Cursor.Current = Cursors.Default

            ' The splash form is closed only after the lists are configured. DoEvents then lets
            ' the main form repaint before any message box or data load.
            fSplash.Close()
            fSplash.Dispose()
            fSplash = Nothing

            Application.DoEvents()

            ' A non-empty sErrMsg means startup failed earlier, so the message is shown and the
            ' form closes without loading data.
            If sErrMsg <> "" Then
                MsgBox(sErrMsg, MsgBoxStyle.Critical, "Smarty")
                Me.Close()
                Exit Sub
            End If


            'initial as always
            lSavedOID = 0
            ' With lSavedOID cleared, RefreshForm selects nothing and fills only the tab iTabPane
            ' points to. bFormLoaded is set only after this, so tabPane_SelectedIndexChanged does
            ' not repopulate before loading is done.
            RefreshForm()

            FocusTreeAsNeeded()

            'prevent repeated calls to init & closing
            bFormLoaded = True

            'start the action hour...
            Me.tmrHour.Enabled = True
        Catch ex As System.Exception
            MsgBox("Error loading main screen: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' While TermProcesses returns True, closing is cancelled until a deadline 10 seconds after the
    ''' first attempt. For example, a first close at 10:00:00 sets 10:00:10; a close at 10:00:05 is
    ''' cancelled, and one at 10:00:11 proceeds.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            tmrHour.Enabled = False

            If (TermProcesses() = True) Then
                ' #12:00:00 AM# is the default Date value, so it marks that no deadline has been
                ' set yet.
                If dTimeExit = #12:00:00 AM# Then
                    dTimeExit = DateAdd(DateInterval.Second, 10, Now)
                End If
                If (Now < dTimeExit) Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            treeProfiles.Focus()

            ' The Outlook wrapper is disposed before TermADO and the shared references are cleared
            ' after it.
            If Not (pOLA Is Nothing) Then
                pOLA.Dispose()
            End If
            pOLA = Nothing

            TermADO()
            lhIcons = Nothing
            oRootNode = Nothing
            oTree = Nothing

        Catch ex As System.Exception
            MsgBox("Error closing main screen: " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The category is reset to all before the tree is rebuilt with the filter text. The button and
    ''' refresh menu are disabled during the rebuild to block a second click, and they are
    ''' re-enabled after the Try, even on error.
    ''' </summary>
    Private Sub btnProfileShowAll_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProfileFilter.Click
        Me.btnProfileFilter.Enabled = False
        Me.mnuRefresh1.Enabled = False

        Try
            sCurCategory = "<All Categories>"
            ProfilesTreeInit(treeProfiles, txtProfileFilter.Text)
        Catch ex As System.Exception
            MsgBox("Error filtering profiles: " + ex.Message)
        End Try
        Me.btnProfileFilter.Enabled = True
        Me.mnuRefresh1.Enabled = True
    End Sub


    Private Sub btnShowAll2_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter2.Click
        ' RefreshForm dispatches on iTabPane, so the button acts only while the appointments tab
        ' is current.
        If iTabPane <> 1 Then
            Exit Sub
        End If

        Me.btnFilter2.Enabled = False
        Me.mnuRefresh2.Enabled = False

        Try
            RefreshForm()
        Catch ex As System.Exception
            MsgBox("Error filtering appointments: " + ex.Message)
        End Try
        Me.mnuRefresh2.Enabled = True
        Me.btnFilter2.Enabled = True

    End Sub

    Private Sub btnShowAll3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter3.Click
        If iTabPane <> 2 Then
            Exit Sub
        End If

        Me.btnFilter3.Enabled = False
        ' The tasks tab shares menuMain2 with appointments, so it disables the same mnuRefresh2
        ' item.
        Me.mnuRefresh2.Enabled = False

        Try
            RefreshForm()
        Catch ex As System.Exception
            MsgBox("Error filtering tasks: " + ex.Message)
        End Try
        Me.mnuRefresh2.Enabled = True
        Me.btnFilter3.Enabled = True
    End Sub

    ''' <summary>
    ''' Tab 0 rebuilds the profile tree. Tabs 1 and 2 repopulate their list for the shared date
    ''' range, clear the details, recount the link menus and reselect lSavedOID. Tab 3 is only
    ''' marked as shown. lSavedOID is cleared afterwards so a later refresh does not reselect a
    ''' stale item.
    ''' </summary>
    Private Sub RefreshForm()

        If iTabPane = 0 Then
            'refresh profiles list
            btnProfileFilter.Enabled = False
            Me.mnuRefresh1.Enabled = False

            Call ProfilesTreeInit(treeProfiles, txtProfileFilter.Text)

            btnProfileFilter.Enabled = True
            Me.mnuRefresh1.Enabled = True
        ElseIf iTabPane = 1 Then
            'refresh appointments list
            Call PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)
            txtDetails2.Text = ""

            ' Nothing is selected right after repopulating, so the link counts are computed before
            ' the reselection below.
            SetupLinksMenu()
            Call SetListViewSelection(lstList2, CStr(lSavedOID))
        ElseIf iTabPane = 2 Then
            'refresh tasks list
            Call PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
            txtDetails3.Text = ""

            SetupLinksMenu()
            Call SetListViewSelection(lstList3, CStr(lSavedOID))
        End If

        lSavedOID = 0
        bShownPane(iTabPane) = True
    End Sub

    ''' <summary>
    ''' The menu is assigned only when it differs from the current one, so the same menu is not
    ''' re-applied on every tab switch.
    ''' </summary>
    Private Sub SetMainMenu(ByRef menu As MainMenu)
        If Me.Menu Is Nothing Then
            Me.Menu = menu
        Else
            If Not (Me.Menu.Equals(menu)) Then
                Me.Menu = menu
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appointments and tasks share menuMain2, so the delete item's label is switched between
    ''' "Delete" and "Close/Delete" on each switch. Their pickers are brought to the shared range
    ''' with bMyAction set, so their ValueChanged handlers ignore the change. A picker that had to
    ''' change marks its tab stale. For example, if the start was moved to the 5th on appointments
    ''' and m_picker3 still shows the 3rd, switching to tasks sets it to the 5th and forces a
    ''' refresh.
    ''' </summary>
    Private Sub tabPane_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabPane.SelectedIndexChanged
        Try
            RequestProcessesStop()

            iTabPane = tabPane.SelectedIndex
            Select Case iTabPane
                Case 0 'profiles
                    SetMainMenu(menuMain1)

                    FocusTreeAsNeeded()
                Case 1 'appointments
                    SetMainMenu(menuMain2)
                    If mnuDelete2.Text <> "Delete" Then
                        mnuDelete2.Text = "Delete"
                        Me.mnuListDelete.Text = "Delete"
                    End If

                    bMyAction = True
                    If m_picker2.Value <> dtMyPickedDate Then
                        m_picker2.Value = dtMyPickedDate
                        bShownPane(iTabPane) = False
                    End If
                    If m_picker22.Value <> dtMyPickedDate2 Then
                        m_picker22.Value = dtMyPickedDate2
                        bShownPane(iTabPane) = False
                    End If
                    bMyAction = False

                Case 2 'Tasks
                    SetMainMenu(menuMain2)
                    If mnuDelete2.Text = "Delete" Then
                        mnuDelete2.Text = "Close/Delete"
                        Me.mnuListDelete.Text = "Close/Delete"
                    End If

                    bMyAction = True
                    If m_picker3.Value <> dtMyPickedDate Then
                        m_picker3.Value = dtMyPickedDate
                        bShownPane(iTabPane) = False
                    End If
                    If m_picker32.Value <> dtMyPickedDate2 Then
                        m_picker32.Value = dtMyPickedDate2
                        bShownPane(iTabPane) = False
                    End If
                    bMyAction = False

                Case 3 'Search
                    SetMainMenu(menuMain4)

                    ' The search tab is always marked shown, so switching to it never triggers a
                    ' refresh.
                    bShownPane(iTabPane) = True
            End Select

            ' Tabs are repopulated only after load has finished and only when stale or never
            ' shown.
            If bFormLoaded = True And bShownPane(iTabPane) = False Then
                'repopulate
                RefreshForm()
            End If
        Catch ex As System.Exception
            MsgBox("Error switching tabs: " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows how many rows in four link tables refer to the selected appointment or task. The same
    ''' four menu items serve both tabs, and each count comes from AdoGetRowCount. On the profiles
    ''' and search tabs the labels are left unchanged.
    ''' </summary>
    Private Sub SetupLinksMenu()
        Dim lSelected As Integer
        Dim sSQL As String

        If iTabPane = 0 Then
            'profiles
        ElseIf iTabPane = 1 Then
            'appointments
            If lstList2.SelectedIndices.Count <> 0 Then
                ' The key of the selected list item is taken as the appointment ID and converted
                ' with CInt before it is put into the queries.
                lSelected = CInt(GetSelectedLVIKey(lstList2))
                sSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" + CStr(lSelected)
                mnuContacts2.Text = "Contacts: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" + CStr(lSelected)
                mnuCalls2.Text = "Calls: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" + CStr(lSelected)
                mnuNotes2.Text = "Notes: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" + CStr(lSelected)
                mnuDocs2.Text = "Docs: " + CStr(AdoGetRowCount(sSQL))
            Else
                ' With no selection, every count is shown as zero without querying.
                lSelected = 0
                mnuContacts2.Text = "Contacts: 0"
                mnuCalls2.Text = "Calls: 0"
                mnuNotes2.Text = "Notes: 0"
                mnuDocs2.Text = "Documents: 0"
            End If
        ElseIf iTabPane = 2 Then
            'tasks
            If lstList3.SelectedIndices.Count <> 0 Then
                ' This branch matches the appointments branch but uses the task link tables and
                ' their TC_, TN_ and TD_ ID columns.
                lSelected = CInt(GetSelectedLVIKey(lstList3))
                sSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" + CStr(lSelected)
                mnuContacts2.Text = "Contacts: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" + CStr(lSelected)
                mnuCalls2.Text = "Calls: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM TASK_NOTES WHERE TN_TASK_ID=" + CStr(lSelected)
                mnuNotes2.Text = "Notes: " + CStr(AdoGetRowCount(sSQL))
                sSQL = "SELECT * FROM TASK_DOCS WHERE TD_TASK_ID=" + CStr(lSelected)
                mnuDocs2.Text = "Docs: " + CStr(AdoGetRowCount(sSQL))
            Else
                lSelected = 0
                mnuContacts2.Text = "Contacts: 0"
                mnuCalls2.Text = "Calls: 0"
                mnuNotes2.Text = "Notes: 0"
                mnuDocs2.Text = "Documents: 0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Each menu item forwards to its button handler, so menu and button share the same checks and
    ''' behaviour.
    ''' </summary>
    Private Sub mnuView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView1.Click
        btnViewProfile_Click()
    End Sub

    Private Sub mnuDelete1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete1.Click
        Call btnDeleteProfile_Click()
    End Sub

    Private Sub mnuView2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView2.Click
        Call btnDetails2_Click()
    End Sub


    Private Sub mnuNew2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew2.Click
        Call btnNew2_Click()
    End Sub

    Private Sub mnuDelete2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete2.Click
        Call btnDelete2_Click()
    End Sub

    Private Sub mnuNewCompany_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewCompany.Click
        Call btnNewCompanyProfile_Click()
    End Sub

    Private Sub mnuNewPerson_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewPerson.Click
        Call btnNewContactProfile_Click()
    End Sub

    Private Sub mnuContacts2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuContacts2.Click
        Call btnViewContacts_Click()
    End Sub

    Private Sub mnuCalls2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCalls2.Click
        Call btnViewCalls_Click()
    End Sub

    Private Sub mnuNotes2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNotes2.Click
        Call btnViewNotes_Click()
    End Sub

    Private Sub mnuDocs2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDocs2.Click
        Call btnViewDocs_Click()
    End Sub

    ''' <summary>
    ''' Picking a start date on the appointments tab updates the shared range used by the tasks tab
    ''' as well, and records the time of the change.
    ''' </summary>
    Private Sub m_picker2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_picker2.ValueChanged
        Try

            ' bMyAction is set while code syncs the pickers, so those changes do not trigger a
            ' reload here.
            If bMyAction = True Then Exit Sub

            If RequestProcessesStop = True Then
                Exit Sub
            End If

            dtMyPickedDate = m_picker2.Value
            dtLastChangedPickedDate = Now

            ' If the new start is after the end, for example start the 6th with end the 4th, the
            ' end picker is set to the 6th. Setting m_picker22.Value raises its ValueChanged
            ' event, so this method returns without repopulating.
            If dtMyPickedDate > dtMyPickedDate2 Then
                m_picker22.Value = dtMyPickedDate
                Exit Sub
            End If

            ' This follows the same order as RefreshForm's appointments branch: fill the list,
            ' clear the details, recount the links, then reselect lSavedOID.
            PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)
            txtDetails2.Text = ""
            SetupLinksMenu()
            Call SetListViewSelection(lstList2, CStr(lSavedOID))

        Catch ex As System.Exception
            MsgBox("Error setting date: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same for the tasks tab, using m_picker3, m_picker32 and lstList3 over the same
    ''' shared range.
    ''' </summary>
    Private Sub m_picker3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_picker3.ValueChanged
        Try

            If bMyAction = True Then Exit Sub

            If RequestProcessesStop = True Then
                Exit Sub
            End If

            dtMyPickedDate = m_picker3.Value
            dtLastChangedPickedDate = Now

            ' A start after the end pushes m_picker32 forward to the start date, and the method
            ' returns without repopulating.
            If dtMyPickedDate > dtMyPickedDate2 Then
                m_picker32.Value = dtMyPickedDate
                Exit Sub
            End If

            PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
            txtDetails3.Text = ""
            SetupLinksMenu()
            Call SetListViewSelection(lstList3, CStr(lSavedOID))

        Catch ex As System.Exception
            MsgBox("Error setting date: " + ex.Message)
        End Try
    End Sub

End Class
