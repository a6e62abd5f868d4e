Option Strict Off
Option Explicit On

Imports System.Data
Imports InTheHand.Data.Adoce

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    '------------------------------------------------------------------------------------------------------
    '   Edit list #2
    '------------------------------------------------------------------------------------------------------

    Private Sub lstList2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstList2.SelectedIndexChanged
        'Get item id (appointment id) of selected item in list #2 and no other list.
        'Display item (appointment text) in detail box.
        'PRECONDITION(S):
        '   We have an initialized list of items in list #2 - no other list.

        Dim lngSelItemOID As Integer
        Dim oAppoint As InTheHand.PocketOutlook.Appointment

        Try
            'Make sure we have a selection
            If lstList2.SelectedIndices.Count = 0 Then Exit Sub

            'Clear everything if we are processing
            If RequestProcessesStop() = True Then Exit Sub

            'Get Selection (appointment id) and appointment object
            lngSelItemOID = CInt(GetSelectedLVIKey(lstList2))
            ' oAppoint is reset so the Finally block disposes only an object fetched on this pass.
            ' If the lookup throws, nothing is disposed.
            oAppoint = Nothing

            'Display item (appointment text) in detail box
            Try
                ' The text is copied out before Finally disposes the appointment.
                oAppoint = pOLA.GetItemFromOid(lngSelItemOID, InTheHand.PocketOutlook.ItemType.Appointment)
                txtDetails2.Text = GetAppointDesc(oAppoint)
            Catch ex As Exception
                ' On failure the details box keeps its previous text.
                MsgBox("Error finding appointment " & CStr(lngSelItemOID) & ": " & ex.Message)
            Finally
                If oAppoint IsNot Nothing Then
                    oAppoint.Dispose()
                End If
                oAppoint = Nothing
            End Try
            ' This runs even when the lookup failed, so the links menu follows the new selection.
            SetupLinksMenu()
        Catch ex As Exception
            ' This catches a selected key that is not a number, since CInt fails on it.
            MsgBox("Error selecting appointment: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Edit list #3
    '------------------------------------------------------------------------------------------------------
    Private Sub lstList3_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstList3.SelectedIndexChanged
        'Get item id (task id) of selected item in list #3 and no other list.
        'Display item (task text) in detail box.
        'PRECONDITION(S):
        '   We have an initialized list of items in list #3 - no other list.

        Dim lngSelItemOID As Integer
        Dim task As InTheHand.PocketOutlook.Task

        Try
            'Make sure we have a selection
            If lstList3.SelectedIndices.Count = 0 Then Exit Sub

            'Clear everything if we are processing
            If RequestProcessesStop() = True Then Exit Sub

            'Get Selection (task id) and task object
            lngSelItemOID = CInt(GetSelectedLVIKey(lstList3))
            ' Same disposal rule as list #2.
            task = Nothing

            'Display item (task text) in detail box
            Try
                task = pOLA.GetItemFromOid(lngSelItemOID, InTheHand.PocketOutlook.ItemType.Task)
                txtDetails3.Text = GetTaskDesc(task)
            Catch ex As Exception
                ' On failure the details box keeps its previous text.
                MsgBox("Error finding task " & CStr(lngSelItemOID) & ": " & ex.Message)
            Finally
                If task IsNot Nothing Then
                    task.Dispose()
                End If
                task = Nothing
            End Try
            ' This runs even when the lookup failed.
            SetupLinksMenu()
        Catch ex As Exception
            MsgBox("Error selecting task: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Expand nodes
    '------------------------------------------------------------------------------------------------------
    Private Sub treeProfiles_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeProfiles.AfterSelect
        'Expand a node after selection and make selection invisible
        'If item is a contact (idx=3) then show it's details.

        Try
            'Prevent selection of unknown item
            If e.Node Is Nothing Then Exit Sub

            'Only take action on action type
            If e.Action <> TreeViewAction.ByMouse Then Exit Sub

            'Clear everything if we are processing
            If RequestProcessesStop() = True Then Exit Sub

            'If node hasn't been expanded, then expand it if it is a:
            '   Company
            '   Category
            '   Department
            '   Groups
            'Note: don't expand a person and not a blank node.
            If e.Node.Nodes.Count = 0 And e.Node.ImageIndex <> ciIconTypePerson Then
                ' Only a node with no loaded children is expanded, so a filled node is not
                ' reloaded. Selections that are not made by mouse exit early, which means setting
                ' SelectedNode in code never triggers an expansion.
                ExpandNodeAsNeeded(e.Node)
            End If

            'Enable or disable menu items based on selected node type
            UpdateTreeMenus(e.Node)

            'Display selection (if we have an actual selection)
            'Note: node image index of 3 = new, 0 = old.
            If e.Node.ImageIndex = ciIconTypePerson Or (e.Node.ImageIndex = ciIconTypeCompany And e.Node.Nodes.Count = 0) Then

                'Let the tree process its tasks before clicking the show event.
                Application.DoEvents()
                ' This runs after the expansion above. A person (image 3) always shows its
                ' profile. A company (image 0) shows it only when expanding added no children. For
                ' example, a company with no people under it opens its details directly.
                btnViewProfile_Click()
            End If

        Catch ex As Exception
            MsgBox("Error selecting node: " & ex.Message)
        End Try

    End Sub

    '------------------------------------------------------------------------------------------------------
    '   Process refresh button and menu
    '------------------------------------------------------------------------------------------------------
    Private Sub mnuRefresh1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh1.Click
        'Reload the data for the tree view of organizations.  Disable and re-enabled the buttons and 
        'contect menu when done.

        'Disable select buttons
        Me.btnProfileFilter.Enabled = False
        ' Both controls stay disabled while the tree reloads, so a second refresh can't start in
        ' between.
        Me.mnuRefresh1.Enabled = False

        Try
            'Get current filter and load treeview with all items
            modProfiles.ProfilesTreeInit(treeProfiles, Me.txtProfileFilter.Text)

        Catch ex As Exception
            ' The error is caught here so the re-enable below always runs.
            MsgBox("Error refreshing screen: " & ex.Message)
        End Try

        'Re-enable Buttons
        Me.btnProfileFilter.Enabled = True
        Me.mnuRefresh1.Enabled = True

    End Sub
    '----------------------------------------------------------------------
    'Function: ClearOtherLevelNodes
    'Inputs:   A node click selection event.
    'Purpose:  Clear all the other child silbing nodes.
    '----------------------------------------------------------------------
    Private Sub ClearOtherLevelNodes()

        Dim oThisNode As TreeNode
        Dim oOtherNode As TreeNode

        'PRECONDITION: Need treenode selections.
        If treeProfiles.SelectedNode Is Nothing Then Exit Sub

        'Get selected node parent, and find child nodes to clear.
        oThisNode = treeProfiles.SelectedNode.Parent
        ' A top-level node has no parent, so nothing is cleared for it.
        If oThisNode Is Nothing = False Then
            For Each oOtherNode In oThisNode.Nodes
                ' This also clears the selected node's own children. The only caller runs when the
                ' selected node has none, so just the siblings' branches are dropped and one
                ' branch per level stays loaded.
                oOtherNode.Nodes.Clear()
            Next oOtherNode
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Expand a node in the profiles treeview
    '------------------------------------------------------------------------------------------------------
    Private Sub ExpandNodeAsNeeded(ByRef oNode As TreeNode)

        'PRECONDITION: oNode was selected.

        'Need to perform an expansion action, if required.
        If oNode Is Nothing Then Exit Sub
        ' Sibling branches are cleared before loading. Expanding one company therefore unloads any
        ' other company at the same level.
        ClearOtherLevelNodes()

        'Expand node if it is a company or category or a group or department.
        'REFERENCE: 2=dept, 24=groups, 25=category, 0 = company.

        If oNode.ImageIndex = ciIconTypeCompany Then
            treeProfiles.BeginUpdate()
            ProfilesTreeExpandCompany(oNode, txtProfileFilter.Text)
            oNode.Expand()
            treeProfiles.EndUpdate()
        ElseIf oNode.ImageIndex = ciIconTypeCategory Then
            treeProfiles.BeginUpdate()
            ' This is set before the expand call, so it already holds this category's tag while
            ' the category loads.
            sCurCategory = oNode.Tag
            ProfilesTreeExpandCategory(oNode, txtProfileFilter.Text)
            oNode.Expand()
            treeProfiles.EndUpdate()
        ElseIf oNode.ImageIndex = ciIconTypePersGroup Then
            treeProfiles.BeginUpdate()
            ProfilesTreeExpandPersGroup(oNode, txtProfileFilter.Text)
            oNode.Expand()
            treeProfiles.EndUpdate()
        ElseIf oNode.ImageIndex = ciIconTypeDepartment Then
            treeProfiles.BeginUpdate()
            ProfilesTreeExpandDept(oNode, txtProfileFilter.Text)
            oNode.Expand()
            treeProfiles.EndUpdate()

            'Expand everything to first level if node is "all" organizations.
        ElseIf oNode.ImageIndex = ciIconTypeMyprofiles Then
            treeProfiles.BeginUpdate()
            ' Image 4 reloads the whole tree from the filter, like the refresh menu, instead of
            ' adding children under oNode. That is why no Expand call follows.
            ProfilesTreeInit(treeProfiles, txtProfileFilter.Text)
            treeProfiles.EndUpdate()
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Update node after item change or add
    '------------------------------------------------------------------------------------------------------
    Private Sub UpdateCurrentNode(ByRef oNode As TreeNode)
        'After putting up a FORM_NEW of type COMPANY, we should have a new company entry.
        'Posts oNode as current node.

        Dim oContact As InTheHand.PocketOutlook.Contact

        'Add new company
        'If company or contact id exists, find the text of the id contact name and 
        'name it content display.

        If oNode Is Nothing Then Exit Sub

        oContact = Nothing

        Try
            If oNode.ImageIndex = ciIconTypeCompany Then
                ' The "<No Company>" node has no contact behind it, so it is never renamed.
                If oNode.Tag <> "<No Company>" Then
                    ' The id comes from lSelItemOID, not from oNode. It must already identify this
                    ' node's contact, as SetSelNodeID leaves it.
                    oContact = pOLA.GetItemFromOid(lSelItemOID, InTheHand.PocketOutlook.ItemType.Contact)
                    ' Tag is updated along with Text because company lookups go by the tag name.
                    oNode.Tag = oContact.CompanyName
                    oNode.Text = oContact.CompanyName
                End If
            ElseIf oNode.ImageIndex = ciIconTypePerson Then
                ' For a person only the text changes. The Tag keeps the value that SetSelNodeID
                ' reads the id from.
                oContact = pOLA.GetItemFromOid(lSelItemOID, InTheHand.PocketOutlook.ItemType.Contact)
                oNode.Text = GetContactName(oContact)
            End If

        Catch ex As Exception
            ' The node below is still selected after an error, because that step is outside the
            ' Try.
            MsgBox("Error updating node: " & ex.Message)
        Finally
            If oContact IsNot Nothing Then
                oContact.Dispose()
            End If
            oContact = Nothing
        End Try

        'Select node
        treeProfiles.SelectedNode = oNode
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Process refresh button and menu
    '------------------------------------------------------------------------------------------------------
    Private Sub mnuRefresh2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh2.Click

        'Reload the data for the lists - no filtering.  Disable and re-enabled the buttons and 
        'contect menu when done.

        'Disable select buttons
        Me.btnFilter2.Enabled = False
        ' The filter buttons are disabled along with the menu while the lists reload.
        Me.btnFilter3.Enabled = False
        Me.mnuRefresh2.Enabled = False

        Try
            RefreshForm()
        Catch ex As Exception
            MsgBox("Error refreshing screen: " & ex.Message)
        End Try

        'Re-enable filter button
        Me.mnuRefresh2.Enabled = True
        Me.btnFilter2.Enabled = True
        Me.btnFilter3.Enabled = True
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Menus
    '------------------------------------------------------------------------------------------------------
    Private Sub mnuTreeView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuComViewDetails.Click
        ' Menu items reuse the button handlers, so menu and button run the same checks.
        btnViewProfile_Click()
    End Sub

    Private Sub mnuTreeNewCompany_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuComNewCompany.Click
        btnNewCompanyProfile_Click()
    End Sub

    Private Sub mnuTreenewPerson_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuComNewPerson.Click
        btnNewContactProfile_Click()
    End Sub

    Private Sub mnuTreeDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuComDelete.Click
        btnDeleteProfile_Click()
    End Sub

    Private Sub mnuListView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListView.Click
        btnDetails2_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        btnNew2_Click()
    End Sub

    Private Sub mnuListDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListDelete.Click
        btnDelete2_Click()
    End Sub

    Private Sub mnuListContacts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListContacts.Click
        btnViewContacts_Click()
    End Sub

    Private Sub mnuListCalls_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListCalls.Click
        btnViewCalls_Click()
    End Sub

    Private Sub mnuListDocs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListDocs.Click
        btnViewDocs_Click()
    End Sub

    Private Sub mnuListNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListNotes.Click
        btnViewNotes_Click()
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Date change on combobox #2
    '------------------------------------------------------------------------------------------------------
    Private Sub m_picker22_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_picker22.ValueChanged
        'Picker 2 selection changed.
        'Ignore if we are setting the date ourself.

        'Do not process if we are enforced in doing something
        'Set the filter time for the top combo box.

        Try
            'Don't process if we are processing
            If bMyAction = True Then Exit Sub
            ' bMyAction is checked first, so changes made by the code itself are ignored before
            ' any running process is asked to stop.
            If RequestProcessesStop() = True Then Exit Sub

            'Save the second filter date
            dtMyPickedDate2 = Me.m_picker22.Value
            ' Pickers 22 and 32 both write the same dtMyPickedDate2, so the last end date picked
            ' applies to whichever list reloads next.
            dtLastChangedPickedDate = Now()

            'Check if date is less than other date
            'If so, change other date - and then it'll auto set itself.
            If dtMyPickedDate > dtMyPickedDate2 Then
                ' When the start date is later than the new end date, the start picker is moved to
                ' the end date. For example, a start of the 10th with a picked end of the 5th
                ' gives the 5th to the 5th. No list is reloaded on this path.
                m_picker2.Value = dtMyPickedDate2

                'Else, both dates are ok.  Re-get both lists.
            Else
                ' Both dates and both From/To checkbox states go to the list load, so the range
                ' follows those checkboxes.
                PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)

                'Clear the details box and setup links
                txtDetails2.Text = ""
                ' The details box is cleared because the reload may drop the old selection.
                ' lSavedOID is then tried; if it is not in the new list, the box stays empty.
                SetupLinksMenu()

                'Try to highlight the last selected appointment. 
                SetListViewSelection(lstList2, CStr(lSavedOID))
            End If

        Catch ex As Exception
            MsgBox("Error setting date: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Date change on combobox #3
    '------------------------------------------------------------------------------------------------------
    Private Sub m_picker32_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_picker32.ValueChanged
        'Picker 3 selection changed.
        'Ignore if we are setting the date ourself.

        'Do not process if we are enforced in doing something
        'Set the filter time for the top combo box.

        Try
            'Don't process if we are processing
            If bMyAction = True Then Exit Sub
            If RequestProcessesStop() = True Then Exit Sub

            'Save the second filter date
            dtMyPickedDate2 = Me.m_picker32.Value
            dtLastChangedPickedDate = Now()

            'Check if date is less than other date
            'If so, change other date - and then it'll auto set itself.
            If dtMyPickedDate > dtMyPickedDate2 Then
                ' Same rule as picker 22, applied to the task list's start picker.
                m_picker3.Value = dtMyPickedDate2

                'Else, both dates are ok.  Re-get both lists.
            Else
                ' Same as the appointment list, using the task filter and checkboxes.
                PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)

                'Clear the details box and setup links
                txtDetails3.Text = ""
                SetupLinksMenu()

                'Try to highlight the last selected task. 
                SetListViewSelection(lstList3, CStr(lSavedOID))
            End If

        Catch ex As Exception
            MsgBox("Error setting date: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Update contact menu
    '------------------------------------------------------------------------------------------------------
    Private Sub UpdateTreeMenus(ByRef oNode As TreeNode)
        'Check all submenus from the popup menu for treeview based on node selected.
        'Not all submenus and options are always present

        'Exit if no node selected.
        If oNode Is Nothing Then Exit Sub

        'Disable all submenus
        Me.mnuView1.Enabled = False
        ' Everything is disabled first so each case only enables what it allows. An image not
        ' listed falls to Case Else, leaving all items disabled and the previous context menu in
        ' place.
        Me.mnuNew1.Enabled = False
        Me.mnuNewCompany.Enabled = False
        Me.mnuNewPerson.Enabled = False
        Me.mnuDelete1.Enabled = False
        Me.mnuLinks1.Enabled = False
        Me.mnuAppoints1.Enabled = False
        Me.mnuTasks1.Enabled = False
        Me.mnuContacts1.Enabled = False
        Me.mnuNotes1.Enabled = False
        Me.mnuDocs1.Enabled = False
        Me.mnuCalls1.Enabled = False
        Me.mnuEmployees1.Enabled = False

        'Only allow a company to be shown if selected and it is a company
        'Node id of 0 = old company node, image idx of 3 = new contact node
        'REFERENCE:
        '   25=category
        '   2=dept
        '   0=company
        '   3=contact (person)
        '   24=groups

        Select Case oNode.ImageIndex
            Case ciIconTypeMyprofiles
                'Reference contact_profiles.bmp file (all organizations)
                treeProfiles.ContextMenu = Nothing
            Case ciIconTypeCategory
                'Reference contact_profiles.bmp file (organization by category)
                Me.mnuNew1.Enabled = True
                Me.mnuNewCompany.Enabled = True
                Me.mnuNewPerson.Enabled = True

                'Select category by category
                treeProfiles.ContextMenu = menuCategory
            Case ciIconTypePersGroup
                'Group menu
                Me.mnuNew1.Enabled = True
                Me.mnuNewCompany.Enabled = True
                Me.mnuNewPerson.Enabled = True

                'Select group by group
                treeProfiles.ContextMenu = menuGroup

            ' A department allows a new person but not a new company.
            Case ciIconTypeDepartment
                'Department menu 1
                Me.mnuNew1.Enabled = True
                Me.mnuNewPerson.Enabled = True

                'Select department by department
                treeProfiles.ContextMenu = menuDept

            ' A company is the only type that enables Employees.
            Case ciIconTypeCompany
                'Company menu
                Me.mnuView1.Enabled = True
                Me.mnuNew1.Enabled = True
                Me.mnuNewCompany.Enabled = True
                Me.mnuNewPerson.Enabled = True
                Me.mnuDelete1.Enabled = True
                Me.mnuLinks1.Enabled = True
                Me.mnuAppoints1.Enabled = True
                Me.mnuTasks1.Enabled = True
                Me.mnuContacts1.Enabled = True
                Me.mnuNotes1.Enabled = True
                Me.mnuDocs1.Enabled = True
                Me.mnuCalls1.Enabled = True
                Me.mnuEmployees1.Enabled = True

                'Select company by company
                treeProfiles.ContextMenu = menuCompany

            ' A person enables no New items and no Employees.
            Case ciIconTypePerson
                'Person menu
                Me.mnuView1.Enabled = True
                Me.mnuDelete1.Enabled = True
                Me.mnuLinks1.Enabled = True
                Me.mnuAppoints1.Enabled = True
                Me.mnuTasks1.Enabled = True
                Me.mnuContacts1.Enabled = True
                Me.mnuNotes1.Enabled = True
                Me.mnuDocs1.Enabled = True
                Me.mnuCalls1.Enabled = True

                'Select person by person
                treeProfiles.ContextMenu = menuPerson

            Case Else

        End Select

    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Add organization node 
    '------------------------------------------------------------------------------------------------------
    Private Sub SetSelNodeID(ByRef oNode As TreeNode)
        'Add a new company or a new contact
        'Node id of 0 = COMPANY node, id of 3 = contact node
        'Display icon #0 if new company or ICON #3 for contact.

        Dim oContact As InTheHand.PocketOutlook.Contact

        If oNode Is Nothing Then Exit Sub
        '---------------------------------------------------------------------
        'COMPANY: If company node 
        'Must have a company name, so use the text of the node itself.
        'Get the primary id.
        '---------------------------------------------------------------------
        If oNode.ImageIndex = ciIconTypeCompany Then
            ' bSelItemCompany and lSelItemOID are the shared selection that the dialogs opened
            ' next read. For any image other than 0 or 3, both keep their previous values.
            bSelItemCompany = True
            lSelItemOID = modProfiles.GetCompanyID(CStr(oNode.Tag))

            'Create organization contact if one doesn't exist.
            'This condition is otherwise impossible since an org. always exists. 
            If lSelItemOID = 0 Then
                ' When no contact exists for the company name, an organizer contact is created
                ' with empty first and last names, FileAs set to the company name, and its new Oid
                ' used.
                oContact = Nothing
                Try
                    oContact = pOLA.CreateContact
                    ' This reads the tree's selected node, not oNode. Every caller shown passes
                    ' SelectedNode, so the two are the same.
                    oContact.CompanyName = CStr(treeProfiles.SelectedNode.Tag)
                    oContact.FirstName = ""
                    oContact.LastName = ""
                    oContact.FileAs = oContact.CompanyName
                    oContact.Save()
                    lSelItemOID = oContact.Oid
                Catch ex As Exception
                    ' If creation fails before Save returns, lSelItemOID stays 0 and the dialogs
                    ' are opened with parent id 0.
                    MsgBox("Error creating contact: " & ex.Message)
                Finally
                    If oContact IsNot Nothing Then
                        oContact.Dispose()
                    End If
                    oContact = Nothing
                End Try
            End If

            'CONTACT NODE: If contact node (has already been saved), get the primary id.
        ElseIf oNode.ImageIndex = ciIconTypePerson Then
            bSelItemCompany = False
            ' A person's id is taken from the trailing number in its tag, so the tag must end with
            ' the contact id.
            lSelItemOID = GetLastStringNumber(oNode.Tag)
        End If

    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Display appointments - node version
    '------------------------------------------------------------------------------------------------------
    Private Sub btnViewAppoints1_Click()
        'Display appointments for company

        Dim frmDialog As frmViewAppoints
        Dim lHandle As IntPtr

        Try
            'Make sure we can process this action
            If RequestProcessesStop() = True Then Exit Sub

            'Must have a node selected
            If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

            'PRECONDITION: Selected Company.
            'Cannot do action without having a valid company selected (i.e. return silently).
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            'Get selected node info
            SetSelNodeID(treeProfiles.SelectedNode)

            'Show form
            lHandle = clsSysAPI.GetActiveWindow()
            ' The active window is saved before the dialog opens so focus can return to it
            ' afterwards.
            frmDialog = New frmViewAppoints()
            With frmDialog
                'Setup the dialog box for our filter parameters
                frmDialog.ResetInited()

                'Setup the SQL string used for finding a matches for the
                'appoints_contacts table.
                .sAppointSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID
                ' These names tell the dialog which link-table columns hold the appointment id,
                ' the key, the role, the status and the parent. The parent value is the selected
                ' contact.
                .sAppointTable = "APPOINTS_CONTACTS"
                .sAppointFldID = "AC_APPOINT_ID"
                .sAppointFldPK = "AC_ID"
                .sAppointFldRole = "AC_ROLE"
                .sAppointFldStatus = "AC_STATUS"
                .sAppointFldParent = "AC_CONTACT_ID"
                .lAppointValParent = lSelItemOID

                'Show the form
                .ShowDialog()
            End With
            ' The dialog is disposed only after ShowDialog returns.
            frmDialog.Dispose()
            frmDialog = Nothing
            clsSysAPI.SetForegroundWindow(lHandle)
            Call clsSysAPI.SetActiveWindow(lHandle)
            FocusTreeAsNeeded()

        Catch ex As Exception
            MsgBox("Error showing appointments: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Show task form - node version
    '------------------------------------------------------------------------------------------------------
    Private Sub btnViewTasks1_Click()
        'Display tasks for company

        Dim frmDialog As frmViewTasks
        Dim lHandle As IntPtr

        Try
            'Make sure we can process this action
            If RequestProcessesStop() = True Then Exit Sub

            'Must have a node selected
            If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

            'PRECONDITION: Selected Company.
            'Cannot do action without having a valid company selected (i.e. return silently).
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            'Get selected node info
            SetSelNodeID(treeProfiles.SelectedNode)

            'Show form
            lHandle = clsSysAPI.GetActiveWindow()
            frmDialog = New frmViewTasks()
            With frmDialog
                'Setup the dialog box for our filter parameters
                frmDialog.ResetInited()

                'Setup the SQL string used for finding a matches for the
                'tasks_contacts table.
                '----------------------------------------------------------------
                'CREATE TABLE "tasks_contacts" ("TC_ID" INTEGER PRIMARY KEY ,
                '"TC_TASK_ID" INTEGER NOT NULL ,"TC_CONTACT_ID" INTEGER NOT NULL,
                'CONSTRAINT fk_tc_contact FOREIGN KEY (tc_contact_id) REFERENCES 
                'contacts(contact_id) ON DELETE NO ACTION ON UPDATE CASCADE );
                '----------------------------------------------------------------

                .sTaskSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID
                ' Same layout as appointments, on the TASKS_CONTACTS link table.
                .sTaskTable = "TASKS_CONTACTS"
                .sTaskFldID = "TC_TASK_ID"
                .sTaskFldPK = "TC_ID"
                .sTaskFldRole = "TC_ROLE"
                .sTaskFldStatus = "TC_STATUS"
                .sTaskFldParent = "TC_CONTACT_ID"
                .lTaskValParent = lSelItemOID

                'Show
                .ShowDialog()
            End With
            frmDialog.Dispose()
            frmDialog = Nothing
            clsSysAPI.SetForegroundWindow(lHandle)
            Call clsSysAPI.SetActiveWindow(lHandle)
            FocusTreeAsNeeded()

        Catch ex As Exception
            MsgBox("Error showing tasks: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Show contacts - node version
    '------------------------------------------------------------------------------------------------------
    Private Sub btnViewContacts1_Click()
        'Display contacts for company

        Dim frmDialog As frmViewContacts
        Dim lHandle As IntPtr

        Try
            'Make sure we can process this action
            If RequestProcessesStop() = True Then Exit Sub

            'Must have a node selected
            If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

            'PRECONDITION: Selected Company.
            'Cannot do action without having a valid company selected (i.e. return silently).
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            'Get selected node info
            SetSelNodeID(treeProfiles.SelectedNode)

            'Show form
            lHandle = clsSysAPI.GetActiveWindow()
            frmDialog = New frmViewContacts()
            With frmDialog
                'Setup the dialog box for our filter parameters
                frmDialog.ResetInited()

                'Setup the SQL string used for finding a matches for the
                'contacts_contacts table.
                'CREATE TABLE "contacts_contacts" ("CC_ID" INTEGER PRIMARY KEY ,"CC_CONTACT_ID" INTEGER NOT NULL ,
                '  "CC_CONTACT2_ID" INTEGER NOT NULL ,"CC_NOTE" TEXT,
                '    CONSTRAINT fk_cc_contact FOREIGN KEY (cc_contact_id) REFERENCES contacts(contact_id)
                '    ON DELETE NO ACTION ON UPDATE CASCADE, CONSTRAINT fk_cc_contact2 FOREIGN KEY (cc_contact2_id) 
                '    REFERENCES contacts(contact_id) ON DELETE NO ACTION ON UPDATE CASCADE );

                .sContactSQL = "SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID
                .sContactTable = "CONTACTS_CONTACTS"
                ' The item id is the other end of the link, and CC_CONTACT_ID is the selected
                ' contact.
                .sContactFldID = "CC_CONTACT2_ID"
                .sContactFldPK = "CC_ID"
                .sContactFldNote = "CC_NOTE"
                .sContactFldParent = "CC_CONTACT_ID"
                .lContactValParent = lSelItemOID

                'Show
                .ShowDialog()
            End With
            frmDialog.Dispose()
            frmDialog = Nothing
            clsSysAPI.SetForegroundWindow(lHandle)
            Call clsSysAPI.SetActiveWindow(lHandle)
            FocusTreeAsNeeded()

        Catch ex As Exception
            MsgBox("Error showing contacts: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Show employees - node version
    '------------------------------------------------------------------------------------------------------
    Private Sub btnViewEmployees1_Click()
        'Display employees for company

        Dim frmDialog As frmViewEmployees
        Dim lHandle As IntPtr

        Try
            'Make sure we can process this action
            If RequestProcessesStop() = True Then Exit Sub

            'Must have a node selected
            If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

            'PRECONDITION: Selected Company.
            'Cannot do action without having a valid company selected (i.e. return silently).
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            'Get selected node info
            SetSelNodeID(treeProfiles.SelectedNode)

            'Show form
            lHandle = clsSysAPI.GetActiveWindow()
            ' Only ResetInited is called here. No SQL, table or parent values are passed to this
            ' dialog.
            frmDialog = New frmViewEmployees()
            With frmDialog
                'Setup the dialog box for our filter parameters
                frmDialog.ResetInited()

                'Show
                .ShowDialog()
            End With
            frmDialog.Dispose()
            frmDialog = Nothing
            clsSysAPI.SetForegroundWindow(lHandle)
            Call clsSysAPI.SetActiveWindow(lHandle)


        Catch ex As Exception
            MsgBox("Error showing employees: " & ex.Message)
        End Try
    End Sub
    '------------------------------------------------------------------------------------------------------
    '   Display notes - node version
    '------------------------------------------------------------------------------------------------------
    Private Sub btnViewNotes1_Click()
        'Display notes for contact

        Dim frmDialog As frmViewNotes
        Dim lHandle As IntPtr

        Try
            'Make sure we can process this action
            If RequestProcessesStop() = True Then Exit Sub

            'Must have a node selected
            If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

            'PRECONDITION: Selected Company.
            'Cannot do action without having a valid company selected (i.e. return silently).
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            'Get selected node info
            SetSelNodeID(treeProfiles.SelectedNode)

            'Show
            lHandle = clsSysAPI.GetActiveWindow()
            frmDialog = New frmViewNotes()
            With frmDialog
                'Setup the dialog box for our filter parameters
                frmDialog.ResetInited()

                'Setup the SQL string used for finding a matches for the
                'contact_notes table.
                '---------------------------------------------------------------------------
                'CREATE TABLE "contact_notes" ("CN_ID" INTEGER PRIMARY KEY  NOT NULL ,
                '"CN_CONTACT_ID" INTEGER NOT NULL , "CN_SUBJECT" TEXT, "CN_DATE" DATETIME,
                ' "CN_NOTE" TEXT NOT NULL ,"CN_FILE" TEXT NOT NULL ,
                'CONSTRAINT fk_n_notes FOREIGN KEY (cn_contact_id) REFERENCES contacts 
                '(contact_id) ON DELETE NO ACTION ON UPDATE CASCADE );
                '---------------------------------------------------------------------------

                .sNoteSQL = "SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID
                .sNoteTable = "CONTACT_NOTES"
                ' Notes belong directly to the contact, so the item id is the note row's own key,
                ' not a link to another record.
                .sNoteFldID = "CN_ID"
                .sNoteFldSubject = "CN_SUBJECT"
                .sNoteFldDate = "CN_DATE"
                .sNoteFldNote = "CN_NOTE"
                .sNoteFldFile = "CN_FILE"
                .sNoteFldParent = "CN_CONTACT_ID"
                .lNoteValParent = lSelItemOID

                'Show
                .ShowDialog()
            End With
            frmDialog.Dispose()
            frmDialog = Nothing
            clsSysAPI.SetForegroundWindow(lHandle)
            Call clsSysAPI.SetActiveWindow(lHandle)
            FocusTreeAsNeeded()

        Catch ex As Exception
            MsgBox("Error showing notes: " & ex.Message)
        End Try
    End Sub

End Class
