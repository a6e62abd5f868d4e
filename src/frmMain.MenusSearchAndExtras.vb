' Handles the main form's context menus, list views, search tab and extra tools for a contact tree
' backed by Pocket Outlook contacts and database tables. Most menu handlers only forward to shared
' routines, so one routine serves several menus. The dialog routines share one sequence: ask
' background processes to stop, record the selected node, save the active window, show the dialog
' modally, dispose it, restore the window and refocus the tree. Sort menus store a mode number in
' a shared field, clear child nodes and re-expand the selected node so it is rebuilt in that
' order. Search state is tracked through the ciProcSearchList process id.
#Region "Imports"

Imports SolviRa.clsSysAPI

Imports InTheHand.PocketOutlook

#End Region

Partial Public Class frmMain
  Inherits System.Windows.Forms.Form

#Region "Callbacks for Context Menus"

  ''''''''''''''''''''''''''''''''''''''''
  '' Show stuff for selected contact
  Private Sub btnViewCalls1_Click()
    Dim frm As frmViewCalls
    Dim hWin As IntPtr
    Try
      ' A True result from RequestProcessesStop ends the handler before the selection is read or
      ' any dialog opens.
      If RequestProcessesStop() = True Then Exit Sub

      If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

      ' Nothing opens for a company node tagged "<No Company>".
      If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And _
         treeProfiles.SelectedNode.Tag = "<No Company>" = True Then Exit Sub

      ' Runs before lSelItemOID is read below, where it feeds both the SQL filter and the parent
      ' value, so the dialog sees the node just chosen.
      SetSelNodeID(treeProfiles.SelectedNode)

      ' Saved before the dialog opens, because focus moves to the dialog and this handle is needed
      ' afterwards to bring the same window back.
      hWin = GetActiveWindow()

      frm = New frmViewCalls()
      frm.ResetInited()

      ' The numeric id is appended directly, so an id of 42 gives "SELECT * FROM CONTACT_CALLS
      ' WHERE CC_CONTACT_ID=42".
      frm.sCallSQL = "SELECT * FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID
      ' The dialog is given the table name and its column names instead of knowing them itself.
      ' lCallValParent repeats the id from the WHERE clause, so both point at the same contact.
      frm.sCallTable = "CONTACT_CALLS"
      frm.sCallFldID = "CC_ID"
      frm.sCallFldSubject = "CC_SUBJECT"
      frm.sCallFldDate = "CC_DATE"
      frm.sCallFldNote = "CC_DETAILS"
      frm.sCallFldFile = "CC_FILE"
      frm.sCallFldOpen = "CC_OPEN"
      frm.sCallFldParent = "CC_CONTACT_ID"
      frm.lCallValParent = lSelItemOID

      ' ShowDialog blocks until the user closes the form. Only then is the form disposed and the
      ' reference dropped.
      frm.ShowDialog()
      frm.Dispose()
      frm = Nothing

      ' Restores the saved window after the dialog. SetForegroundWindow's result is not checked.
      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      ' Moves focus back to the tree only when the first tab is showing.
      FocusTreeAsNeeded()

    Catch ex As Exception
      ' Any failure along the way is reported in a message box and not rethrown, so the form stays
      ' usable.
      MsgBox("Error showing calls: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same sequence as the calls routine, against the CONTACT_DOCS table with URL, date
  ''' and description columns instead of subject, note, file and open columns.
  ''' </summary>
  Private Sub btnViewDocs1_Click()
    Dim frmVD As frmViewDocs
    Dim hWin As IntPtr
    Try
      If RequestProcessesStop() = True Then Exit Sub

      If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

      If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And _
         treeProfiles.SelectedNode.Tag = "<No Company>" = True Then Exit Sub

      SetSelNodeID(treeProfiles.SelectedNode)

      hWin = GetActiveWindow()

      frmVD = New frmViewDocs()
      frmVD.ResetInited()

      ' With lSelItemOID = 7 this becomes "SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=7".
      ' lDocValParent below holds the same 7.
      frmVD.sDocSQL = "SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID
      frmVD.sDocTable = "CONTACT_DOCS"
      frmVD.sDocFldID = "CD_ID"
      frmVD.sDocFldURL = "CD_URL"
      frmVD.sDocFldDate = "CD_DATE"
      frmVD.sDocFldDesc = "CD_DESC"
      frmVD.sDocFldParent = "CD_CONTACT_ID"
      frmVD.lDocValParent = lSelItemOID

      frmVD.ShowDialog()
      frmVD.Dispose()
      frmVD = Nothing

      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      FocusTreeAsNeeded()

    Catch ex As Exception
      MsgBox("Error showing documents: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the other dialog routines, this one loads the Outlook contact first. The outer Finally
  ''' ensures the contact object is disposed even if a failure occurs before the explicit disposal.
  ''' </summary>
  Private Sub btnViewCustomFeatures_Click()
    Dim conThis As Contact = Nothing

    Try
      Dim frmProf As frmProfile
      Dim hWin As IntPtr
      Try
        If RequestProcessesStop() = True Then Exit Sub

        If treeProfiles.SelectedNode Is Nothing = True Then Exit Sub

        If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany And _
           treeProfiles.SelectedNode.Tag = "<No Company>" = True Then Exit Sub

        SetSelNodeID(treeProfiles.SelectedNode)

        ' Loads the Pocket Outlook contact by its object id. SetupCommonProfile uses it together
        ' with bSelItemCompany before the contact is released just below.
        conThis = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
        SetupCommonProfile(conThis, bSelItemCompany)

        ' The contact is disposed and cleared before the dialog opens. Setting it to Nothing keeps
        ' the Finally check from disposing it a second time.
        conThis.Dispose()
        conThis = Nothing

        hWin = GetActiveWindow()

        frmProf = New frmProfile(1)
        frmProf.ShowDialog()
        frmProf.Dispose()
        frmProf = Nothing
        SetForegroundWindow(hWin)
        SetActiveWindow(hWin)

        FocusTreeAsNeeded()
      Catch ex As Exception
        MsgBox("Error showing custom features: " & ex.Message)
      End Try

    Finally
      ' This runs after the inner Catch has already shown any error, so it only matters when the
      ' failure came between loading and disposing the contact.
      If conThis Is Nothing = False Then conThis.Dispose()
      conThis = Nothing
    End Try
  End Sub

  ''' <summary>
  ''' Menu items in the list menus (mnu...1), the company tree menu (menuCom...) and the person menu
  ''' (menuPrs...) all forward to the same routines. Any change in behaviour therefore belongs in
  ''' those routines.
  ''' </summary>
  Private Sub mnuAppoints1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAppoints1.Click
    btnViewAppoints1_Click()

  End Sub

  Private Sub mnuTasks1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTasks1.Click
    btnViewTasks1_Click()
  End Sub

  Private Sub mnuNotes1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNotes1.Click
    btnViewNotes1_Click()
  End Sub

  Private Sub mnuCalls1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalls1.Click
    btnViewCalls1_Click()
  End Sub

  Private Sub mnuDocs1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDocs1.Click
    btnViewDocs1_Click()
  End Sub

  Private Sub mnuContacts1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuContacts1.Click
    btnViewContacts1_Click()
  End Sub

  Private Sub mnuEmployees1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEmployees1.Click
    btnViewEmployees1_Click()
  End Sub

  Private Sub mnuTreeAppoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComAppoints.Click
    btnViewAppoints1_Click()
  End Sub

  Private Sub mnuTreeTasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComTasks.Click
    btnViewTasks1_Click()
  End Sub

  Private Sub mnuTreeNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComNotes.Click
    btnViewNotes1_Click()
  End Sub

  Private Sub mnuTreeCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComCalls.Click
    btnViewCalls1_Click()
  End Sub

  Private Sub mnuTreeDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComDocs.Click
    btnViewDocs1_Click()
  End Sub

  Private Sub mnuTreeContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComContacts.Click
    btnViewContacts1_Click()
  End Sub

  Private Sub mnuTreeEmployees_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComEmployees.Click
    btnViewEmployees1_Click()
  End Sub

  ''' <summary>
  ''' Activating an item in either list opens its details through the same routine.
  ''' </summary>
  Private Sub lstList2_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList2.ItemActivate
    btnDetails2_Click()
  End Sub


  Private Sub lstList3_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList3.ItemActivate
    btnDetails2_Click()
  End Sub

  Private Sub mnuTreeViewFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComViewFeatures.Click
    btnViewCustomFeatures_Click()
  End Sub

  ''' <summary>
  ''' Each list view sorts on the clicked column through one shared helper. The column index comes
  ''' from the event.
  ''' </summary>
  Private Sub lstList2_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstList2.ColumnClick
    SortListOnColumn(lstList2, e.Column)
  End Sub

  Private Sub lstList3_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstList3.ColumnClick
    SortListOnColumn(lstList3, e.Column)

  End Sub

  ''' <summary>
  ''' iSortByCat is 1 for company, 2 for first-last and 3 for last-first. Only the matching menu
  ''' item stays checked, so the three check marks never disagree.
  ''' </summary>
  Private Sub menuCatSortByCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatSortByCompany.Click
    iSortByCat = 1
    menuCatSortByCompany.Checked = True
    menuCatSortByFirstLast.Checked = False
    menuCatSortByLastFirst.Checked = False

    Try
      ' Other tree levels are cleared and the selected node is expanded again, so its children are
      ' rebuilt in the new order.
      ClearOtherLevelNodes()
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try

  End Sub

  Private Sub menuCatSortByFirstLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatSortByFirstLast.Click
    iSortByCat = 2
    menuCatSortByCompany.Checked = False
    menuCatSortByFirstLast.Checked = True
    menuCatSortByLastFirst.Checked = False

    Try
      ClearOtherLevelNodes()
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub menuCatSortByLastFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatSortByLastFirst.Click
    iSortByCat = 3
    menuCatSortByCompany.Checked = False
    menuCatSortByFirstLast.Checked = False
    menuCatSortByLastFirst.Checked = True

    Try
      ClearOtherLevelNodes()
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub menuCatNewCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatNewCompany.Click
    btnNewCompanyProfile_Click()
  End Sub

  Private Sub menuCatNewPerson_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatNewPerson.Click
    btnNewContactProfile_Click()
  End Sub

  Private Sub menuGrpNewPerson_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpNewPerson.Click
    btnNewContactProfile_Click()
  End Sub

  ''' <summary>
  ''' Group sorting keeps its own mode in iSortByGrp, using the same values 1 to 3 as category
  ''' sorting. It clears only the selected node's children before re-expanding, and with no
  ''' selection it still calls ExpandNodeAsNeeded with Nothing.
  ''' </summary>
  Private Sub SortGrpByCompany()
    iSortByGrp = 1
    menuGrpSortByCompany.Checked = True
    menuGrpSortByFirstLast.Checked = False
    menuGrpSortByLastFirst.Checked = False

    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub SortGrpByFirstLastName()
    iSortByGrp = 2
    menuGrpSortByCompany.Checked = False
    menuGrpSortByFirstLast.Checked = True
    menuGrpSortByLastFirst.Checked = False

    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub SortGrpByLastFirstName()
    iSortByGrp = 3
    menuGrpSortByCompany.Checked = False
    menuGrpSortByFirstLast.Checked = False
    menuGrpSortByLastFirst.Checked = True

    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' iSortByDep only takes 2 or 3 here, with no company option. The company and department menus
  ''' are checked together, so both show the mode currently in force.
  ''' </summary>
  Private Sub SortContactsByFirstLastName()
    iSortByDep = 2
    menuComSortByFirstLast.Checked = True
    menuComSortByLastFirst.Checked = False
    menuDeptSortByFirstLast.Checked = True
    menuDeptSortByLastFirst.Checked = False

    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub SortContactsByLastFirstName()
    iSortByDep = 3
    menuComSortByFirstLast.Checked = False
    menuComSortByLastFirst.Checked = True
    menuDeptSortByFirstLast.Checked = False
    menuDeptSortByLastFirst.Checked = True

    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the selected node's children without changing any sort mode. It is shared by the four
  ''' refresh menus below.
  ''' </summary>
  Private Sub RefreshCurNode()
    Try
      If treeProfiles.SelectedNode Is Nothing = False Then
        treeProfiles.SelectedNode.Nodes.Clear()
      End If
      ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    Catch ex As Exception
      MsgBox("Error refreshing screen: " & ex.Message)
    End Try
  End Sub

  Private Sub menuGrpSortByFirstLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpSortByFirstLast.Click
    SortGrpByFirstLastName()
  End Sub

  Private Sub menuGrpSortByLastFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpSortByLastFirst.Click
    SortGrpByLastFirstName()
  End Sub

  Private Sub menuComSortByFirstLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComSortByFirstLast.Click
    SortContactsByFirstLastName()
  End Sub

  Private Sub menuComSortByLastFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComSortByLastFirst.Click
    SortContactsByLastFirstName()
  End Sub

  Private Sub menuPrsViewDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsViewDetails.Click
    btnViewProfile_Click()
  End Sub

  Private Sub menuPrsViewFeatures_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsViewFeatures.Click
    btnViewCustomFeatures_Click()
  End Sub

  Private Sub menuPrsAppoints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsAppoints.Click
    btnViewAppoints1_Click()
  End Sub

  Private Sub menuPrsTasks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsTasks.Click
    btnViewTasks1_Click()
  End Sub

  Private Sub menuPrsContacts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsContacts.Click
    btnViewContacts1_Click()
  End Sub

  Private Sub menuPrsNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsNotes.Click
    btnViewNotes1_Click()
  End Sub

  Private Sub menuPrsCalls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsCalls.Click
    btnViewCalls1_Click()
  End Sub

  Private Sub menuPrsDocs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsDocs.Click
    btnViewDocs1_Click()
  End Sub

  Private Sub menuPrsDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrsDelete.Click
    btnDeleteProfile_Click()
  End Sub

  Private Sub menuCatRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatRefresh.Click
    RefreshCurNode()
  End Sub

  Private Sub menuGrpRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpRefresh.Click
    RefreshCurNode()
  End Sub

  Private Sub menuComRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuComRefresh.Click
    RefreshCurNode()
  End Sub

  ''''''''''''''''''
  ' CHANGE TAB STUFF
  Private Sub FocusTreeAsNeeded()
    ' Tab 0 holds the tree. On other tabs focus is left where it is, so a list there is not
    ' interrupted.
    If tabPane.SelectedIndex = 0 Then
      treeProfiles.Focus()
    End If
  End Sub

  Private Sub menuGrpNewCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpNewCompany.Click
    btnNewCompanyProfile_Click()
  End Sub

  Private Sub menuGrpSortByCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGrpSortByCompany.Click
    SortGrpByCompany()
  End Sub

  Private Sub menuDeptSortByFirstLast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeptSortByFirstLast.Click
    SortContactsByFirstLastName()
  End Sub

  Private Sub menuDeptSortByLastFirst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeptSortByLastFirst.Click
    SortContactsByLastFirstName()
  End Sub

  Private Sub menuDeptNewPerson_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeptNewPerson.Click
    btnNewContactProfile_Click()
  End Sub

  Private Sub menuDeptRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeptRefresh.Click
    RefreshCurNode()
  End Sub

#End Region

  ''' <summary>
  ''' Unlike the other dialog routines, this one does not ask running processes to stop and has no
  ''' error handler, so an exception escapes to the caller. Afterwards the selected node is expanded
  ''' again, without its children being cleared first.
  ''' </summary>
  Private Sub btnEditGroups_Click()
    Dim hWin As IntPtr
    Dim frmEG As frmEditGroups

    hWin = GetActiveWindow()

    frmEG = New frmEditGroups(True)
    frmEG.ShowDialog()
    frmEG.Dispose()
    frmEG = Nothing

    SetForegroundWindow(hWin)
    SetActiveWindow(hWin)

    ExpandNodeAsNeeded(treeProfiles.SelectedNode)
    FocusTreeAsNeeded()
  End Sub

#Region "Callback for new group"

  Private Sub menuCatNewGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCatNewGroup.Click
    btnEditGroups_Click()
  End Sub

#End Region

#Region "Callbacks for Show All functionality"

  '''''''''''''''
  ' SHOW ALL STUFF
  Private Sub cbFrom2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFrom2.CheckStateChanged
    ' Changing a date bound's check box reruns the matching show-all routine. The check box is
    ' passed as sender, with Nothing for the event arguments.
    btnShowAll2_Click1(cbFrom2, Nothing)
  End Sub

  Private Sub cbTo2_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTo2.CheckStateChanged
    btnShowAll2_Click1(cbTo2, Nothing)
  End Sub

  Private Sub cbFrom3_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFrom3.CheckStateChanged
    btnShowAll3_Click(cbFrom3, Nothing)
  End Sub

  Private Sub cbTo3_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbTo3.CheckStateChanged
    btnShowAll3_Click(cbTo3, Nothing)
  End Sub

#End Region

#Region "Callback for pressing search button"

  ''' <summary>
  ''' Puts the tree into all-categories mode. It clears the children of every first-level node under
  ''' the root and selects the root only when it is not already selected. An empty tree makes
  ''' Nodes(0) throw, and the error is shown, but sCurCategory is still set after the Try.
  ''' </summary>
  Private Sub SetAllCategoriesMode()
    Dim root As TreeNode, node As TreeNode
    Try
      root = treeProfiles.Nodes(0)
      If root Is Nothing = False Then
        For Each node In root.Nodes
          node.Nodes.Clear()
        Next
        If treeProfiles.SelectedNode Is Nothing OrElse treeProfiles.SelectedNode.Equals(root) = False Then
          treeProfiles.SelectedNode = root
        End If
      End If
    Catch ex As Exception
      MsgBox("Error selecting tree root: " & ex.Message)
    End Try

    sCurCategory = "<All Categories>"
  End Sub

  Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
    Try
      ' The button stays off and Stop stays on only while PopulateSearchList runs. Both flip back
      ' once it returns or fails.
      btnSearch.Enabled = False
      mnuStop4.Enabled = True

      ' The tree is reset to all categories before results are listed, so the tree and the search
      ' list start from the same state.
      SetAllCategoriesMode()

      ' The search text and the list to fill are passed in, and the results go into lstSearch.
      PopulateSearchList(txtSearch.Text, lstSearch)

    Catch ex As Exception
      MsgBox("Error performing search: " & ex.Message)
    Finally
      btnSearch.Enabled = True
      mnuStop4.Enabled = False
    End Try
  End Sub

#End Region

  Private Sub lstSearch_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSearch.ItemActivate
    ' While the search is running, activating a result only asks it to stop. Details open only
    ' once it is idle. mnuStop4 and mnuClear4 check the same id.
    If IsProcessRunning(ciProcSearchList) = True Then
      SetProcessStop(ciProcSearchList)
    Else
      ' Resets the tree the same way the search button does before the chosen result's details are
      ' shown.
      SetAllCategoriesMode()
      Dim lvi As ListViewItem
      lvi = GetSelectedLVI(lstSearch)
      If lvi Is Nothing = False Then
        ShowSearchItemDetails(lvi)
      End If
    End If
  End Sub

  Private Sub mnuStop4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop4.Click
    ' When no search is running the click does nothing.
    If IsProcessRunning(ciProcSearchList) = True Then SetProcessStop(ciProcSearchList)
  End Sub

  Private Sub lstSearch_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstSearch.ColumnClick
    SortListOnColumn(lstSearch, e.Column)
  End Sub

  Private Sub mnuViewFiles1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewFiles1.Click
    Try
      ' Uses the same stop-save-show-restore sequence as the contact dialogs, but needs no tree
      ' selection.
      If RequestProcessesStop() = True Then Exit Sub

      Dim frm As frmViewFiles, hWin As IntPtr

      hWin = GetActiveWindow()

      frm = New frmViewFiles()
      frm.ShowDialog()
      frm.Dispose()
      frm = Nothing
      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      FocusTreeAsNeeded()

    Catch ex As Exception
      MsgBox("Error showing files: " & ex.Message)
    End Try
  End Sub

  Private Sub mnuClear4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear4.Click
    ' A running search is stopped first, so the list is not cleared while it may still be
    ' filling it.
    If IsProcessRunning(ciProcSearchList) = True Then
      SetProcessStop(ciProcSearchList)
    Else
      ' Empties both the result list and the search text, so the next search starts blank.
      lstSearch.Items.Clear()
      txtSearch.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Same modal sequence as the files dialog, opening the birthdays view.
  ''' </summary>
  Private Sub mnuRecentBirthdays1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecentBirthdays1.Click
    Try
      If RequestProcessesStop() = True Then Exit Sub

      Dim frmVB As frmViewBirthday, hWin As IntPtr

      hWin = GetActiveWindow()

      frmVB = New frmViewBirthday()
      frmVB.ShowDialog()
      frmVB.Dispose()
      frmVB = Nothing

      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      FocusTreeAsNeeded()

    Catch ex As Exception
      MsgBox("Error showing birthdays: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Same modal sequence, opening the anniversaries view.
  ''' </summary>
  Private Sub mnuRecentAnniversaries1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecentAnniversaries1.Click
    Try
      If RequestProcessesStop() = True Then Exit Sub

      Dim frmVA As frmViewAnniversaries, hWin As IntPtr

      hWin = GetActiveWindow()

      frmVA = New frmViewAnniversaries()
      frmVA.ShowDialog()
      frmVA.Dispose()
      frmVA = Nothing

      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      FocusTreeAsNeeded()

    Catch ex As Exception
      MsgBox("Error showing anniversaries: " & ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Same modal sequence, opening the date and financial calculator.
  ''' </summary>
  Private Sub mnuDateFinCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDateFinCalc.Click
    Try
      If RequestProcessesStop() = True Then Exit Sub

      Dim frmDFC As frmDateFinCalc, hWin As IntPtr

      hWin = GetActiveWindow()

      frmDFC = New frmDateFinCalc()
      frmDFC.ShowDialog()
      frmDFC.Dispose()
      frmDFC = Nothing

      SetForegroundWindow(hWin)
      SetActiveWindow(hWin)

      FocusTreeAsNeeded()

    Catch ex As Exception
      MsgBox("Error showing date & fin calculator: " & ex.Message)
    End Try
  End Sub

  Private Sub txtProfileFilter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProfileFilter.GotFocus
    ' This text box switches the input panel through its Enabled property directly. The filter and
    ' search boxes below use the EnableSIP and DisableSIP helpers instead.
    sipObj.Enabled = True
  End Sub

  Private Sub txtProfileFilter_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProfileFilter.LostFocus
    sipObj.Enabled = False
  End Sub

  Private Sub sipObj_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles sipObj.EnabledChanged
  End Sub

  Private Sub txtFilter2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter2.GotFocus
    ' The input panel is shown while a filter or search box has focus and hidden again when focus
    ' leaves.
    EnableSIP(sipObj)
  End Sub

  Private Sub txtFilter2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter2.LostFocus
    DisableSIP(sipObj)
  End Sub

  Private Sub txtFilter3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter3.GotFocus
    EnableSIP(sipObj)
  End Sub

  Private Sub txtFilter3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter3.LostFocus
    DisableSIP(sipObj)
  End Sub

  Private Sub txtSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.GotFocus
    EnableSIP(sipObj)
  End Sub

  Private Sub txtSearch_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.LostFocus
    DisableSIP(sipObj)
  End Sub

  Private Sub mnuHelp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp1.Click
    ' The help topic is keyed by the form title and the 1-based tab number, so tab index 2 gives
    ' "3".
    ShowHelp(Me.Text, CStr(tabPane.SelectedIndex + 1))
  End Sub

End Class
