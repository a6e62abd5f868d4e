' Handles the main form's delete, details and new buttons for contact profiles, appointments and
' tasks. Each handler first calls RequestProcessesStop and quits when it returns True, then acts
' on the selected tree node or list row, and for appointments and tasks on the pane chosen by
' iTabPane (1 appointments in lstList2, 2 tasks in lstList3). Deletion clears the item's link rows
' through AdoUpdate before removing the item from Pocket Outlook by its Oid through pOLA. After an
' appointment or task changes, that pane's list is rebuilt with the picked date range and filter
' text, and the item is reselected by its Oid where it still exists.
Imports InTheHand.Data.Adoce

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Deletes the selected company or person profile. It clears every row linked to the contact
    ''' id, and for a company it moves child companies under its own parent and moves members to
    ''' that parent's name. It then deletes the contact and its tree node. The id and the company
    ''' flag are kept in the form fields lSelItemOID and bSelItemCompany.
    ''' </summary>
    Private Sub btnDeleteProfile_Click()
        Dim sMsg As String
        Dim sSQL As String
        Dim oC As InTheHand.PocketOutlook.Contact
        Dim iCo As Integer
        Dim sCo As String
        Dim oContacts As InTheHand.PocketOutlook.OutlookItemCollection
        Dim sPar As String
        Dim sFilter As String
        Dim saFilterParts() As String
        Dim tn As TreeNode
        Dim rst As Recordset

        Try
            ' When RequestProcessesStop returns True, nothing has been read or changed yet.
            If RequestProcessesStop() Then Exit Sub

            '------------------------------------------------------------------------------
            If treeProfiles.SelectedNode Is Nothing Then Exit Sub
            ' The node's icon, not its text, decides the kind: the company icon sets
            ' bSelItemCompany, the person icon clears it, and any other node is refused with an
            ' error.
            If treeProfiles.SelectedNode.ImageIndex = ciIconTypeCompany Then
                bSelItemCompany = True
            ElseIf treeProfiles.SelectedNode.ImageIndex = ciIconTypePerson Then
                bSelItemCompany = False
            Else
                ShowError("Please select a company or person!")
                Exit Sub
            End If
            If bSelItemCompany And treeProfiles.SelectedNode.Tag = "<No Company>" Then Exit Sub

            '--------------------------------------
            lSelItemOID = GetContactID(treeProfiles.SelectedNode)
            ' A company node can have no contact of its own (id 0), so one is made from the node
            ' text with empty names, giving an Oid to delete by. If creating it fails, the id
            ' stays 0 and the check below reports that there is no profile.
            If lSelItemOID = 0 And bSelItemCompany Then
                Try
                    oC = pOLA.CreateContact
                    oC.CompanyName = GetStringNoNumber(treeProfiles.SelectedNode.Text)
                    oC.FirstName = ""
                    oC.LastName = ""
                    ' FileAs equal to CompanyName marks this contact as the company itself, and
                    ' the member filter further down excludes exactly that contact.
                    oC.FileAs = oC.CompanyName
                    oC.Save()
                    lSelItemOID = oC.Oid
                Catch ex As Exception
                    MsgBox("Error creating company profile: " & ex.Message)
                Finally
                    If Not oC Is Nothing Then oC.Dispose()
                    oC = Nothing
                End Try
            End If
            '--------------------------------------
            If lSelItemOID <= 0 Then
                ' Reached for a person with no contact id, or for a company whose contact could
                ' not be created.
                ShowInfo("There is no profile created for '" & GetStringNoNumber(treeProfiles.SelectedNode.Text) & "'!")
                Exit Sub
            End If
            sMsg = "Are you sure you want to delete profile for '" & GetStringNoNumber(treeProfiles.SelectedNode.Text) & "'?"
            ' Nothing is deleted until the user confirms. From here on, link rows are removed
            ' table by table using the contact id.
            If Not ShowConfirm(sMsg) Then Exit Sub

            '-----------------------------------------------------------------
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
            ' The contact-to-contact table is cleared once per column, so a link goes whichever
            ' side names this contact.
            sSQL = "DELETE FROM CONTACTS_CONTACTS WHERE CC_CONTACT2_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_IMAGES WHERE CI_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)
            sSQL = "DELETE FROM CONTACT_PGROUPS WHERE CPG_CONTACT_ID=" & lSelItemOID
            AdoUpdate(sSQL)

            '-----------------------------------------------------------------
            If bSelItemCompany Then
                ' The parent is read before the company's own hierarchy row is removed further
                ' down. Example: company 12 with parent 5 and children 20 and 21 leaves 20 and 21
                ' under 5, and its members take company 5's name.
                sSQL = "SELECT CCO_PARENT_ID FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & lSelItemOID
                sPar = AdoGetFirstField(sSQL)
                ' sPar holds the parent id as text. A null or 0 means a top-level company, whose
                ' members end up with an empty company name.
                If Not IsDBNull(sPar) And Not (sPar = 0) Then
                    Try
                        oC = pOLA.GetItemFromOid(sPar, InTheHand.PocketOutlook.ItemType.Contact)
                        '-----------------------------------------------
                        sCo = oC.CompanyName
                        '-----------------------------------------------
                        'update all other children
                        sSQL = "SELECT * FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & lSelItemOID
                        ' A dynamic recordset lets each child row's parent column be rewritten in
                        ' place and saved with Update before moving to the next row.
                        rst = AdoSelectDyn(sSQL)
                        While Not rst.EOF
                            rst.Fields("CCO_PARENT_ID").Value = sPar
                            rst.Update()
                            rst.MoveNext()
                        End While
                        rst.Close()
                        rst = Nothing

                    Catch ex As Exception
                        ' When the parent's contact cannot be loaded (oC is still Nothing), its
                        ' hierarchy rows are dropped both as parent and as child, and the members
                        ' are left without a company. A parent that was loaded keeps its rows.
                        MsgBox("Error finding parent company " & sPar & ": " & ex.Message)
                        If oC Is Nothing Then
                            sCo = ""

                            sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & sPar
                            AdoUpdate(sSQL)
                            sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & sPar
                            AdoUpdate(sSQL)
                        End If

                    Finally
                        If Not oC Is Nothing Then oC.Dispose()
                        oC = Nothing
                    End Try
                Else
                    sCo = ""
                End If

                ' The deleted company's own row goes last, after its parent id has been read and
                ' used. Children not moved to a parent above (a top-level company's, or when the
                ' parent was not found) lose their row and so become top-level companies.
                sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & lSelItemOID
                AdoUpdate(sSQL)
                sSQL = "DELETE FROM CHILD_COMPANIES WHERE CCO_PARENT_ID=" & lSelItemOID
                AdoUpdate(sSQL)

                'does it have other contacts with same company?
                oContacts = Nothing
                Try
                    ' The node Tag holds the company name that members are matched on. sSQL and
                    ' sPar are reused here as that name and as a double-quote character.
                    sSQL = treeProfiles.SelectedNode.Tag
                    sPar = """"
                    ' Example: for Tag Alpha the filter reads [CompanyName] = "Alpha" And [FileAs]
                    ' <> "Alpha". That matches the members but not the company contact, whose
                    ' FileAs is its own name.
                    saFilterParts = New String(7) { _
                        "[CompanyName] = ", sPar, sSQL, sPar, _
                        " And [FileAs] <> ", sPar, sSQL, sPar _
                    }
                    sFilter = String.Concat(saFilterParts)
                    oContacts = pOLA.Contacts.Items.Restrict(sFilter)
                    ' A saved member no longer matches the filter. Counting down from the last
                    ' index keeps the indexes still to visit unchanged if the restricted
                    ' collection drops renamed items.
                    For iCo = oContacts.Count - 1 To 0 Step -1
                        oC = oContacts.Item(iCo)
                        ' sCo is the parent company's name, or empty when there is no parent or it
                        ' could not be loaded.
                        oC.CompanyName = sCo
                        oC.Save()
                        oC.Dispose()
                    Next

                Catch ex As Exception
                    ' The company is kept when its members cannot all be renamed, so no member
                    ' is left with the name of a deleted company.
                    MsgBox("Error renaming company members: " & ex.Message)
                    Exit Sub
                Finally
                    If Not oContacts Is Nothing Then oContacts.Dispose()
                    oContacts = Nothing
                End Try
            End If
            '--------------------------------------
            oC = Nothing
            ' A contact that cannot be loaded or deleted is only reported, and its tree node is
            ' still removed below.
            Try
                oC = pOLA.GetItemFromOid(lSelItemOID, InTheHand.PocketOutlook.ItemType.Contact)
                oC.Delete()
            Catch ex As Exception
                MsgBox("Error finding contact " & lSelItemOID & ": " & ex.Message)
            Finally
                If Not oC Is Nothing Then oC.Dispose()
                oC = Nothing
            End Try

            ' The parent is selected before the child is removed, so the selection stays on an
            ' existing node, and that parent then gets its count and menus refreshed.
            tn = treeProfiles.SelectedNode
            treeProfiles.SelectedNode = tn.Parent
            tn.Parent.Nodes.Remove(tn)
            tn = Nothing

            SetupContactCount(treeProfiles.SelectedNode)

            UpdateTreeMenus(treeProfiles.SelectedNode)

        Catch ex As Exception
            MsgBox("Error deleting profile: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected appointment (pane 1) or task (pane 2) in Pocket Outlook, then rebuilds
    ''' that list and reselects the item so changes made there show. Any other iTabPane value does
    ''' nothing.
    ''' </summary>
    Private Sub btnDetails2_Click()
        Dim sSel As String
        Dim lOid As Integer
        Dim hActive As IntPtr

        Dim oAp As InTheHand.PocketOutlook.Appointment
        Dim ts As InTheHand.PocketOutlook.Task

        Try
            If RequestProcessesStop() Then Exit Sub

            '----------------------------------------------------------------------
            If iTabPane = 1 Then
                If lstList2.SelectedIndices.Count = 0 Then Exit Sub
                sSel = GetSelectedLVIKey(lstList2)
                ' The list item key is the item's Oid as text, converted to Integer by the
                ' assignment.
                lOid = sSel
                '--------------------------------------------------------------------
                hActive = clsSysAPI.GetActiveWindow()
                oAp = Nothing
                Try
                    oAp = pOLA.GetItemFromOid(lOid, InTheHand.PocketOutlook.ItemType.Appointment)
                    oAp.Display()
                    clsSysAPI.SetForegroundWindow(hActive)
                    clsSysAPI.SetActiveWindow(hActive)
                Catch ex As Exception
                    MsgBox("Error finding appointment " & lOid & ": " & ex.Message)
                Finally
                    If Not oAp Is Nothing Then oAp.Dispose()
                    oAp = Nothing
                End Try
                '-----------------------------------------------------
                PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)
                ' The selection is restored by the Oid key, not by row index, after the list is
                ' rebuilt.
                SetListViewSelection(lstList2, CStr(lOid))

            ElseIf iTabPane = 2 Then
                If lstList3.SelectedIndices.Count = 0 Then Exit Sub
                sSel = GetSelectedLVIKey(lstList3)
                lOid = sSel
                '--------------------------------------------------------------------
                hActive = clsSysAPI.GetActiveWindow()
                ts = Nothing
                Try
                    ts = pOLA.GetItemFromOid(lOid, InTheHand.PocketOutlook.ItemType.Task)
                    ts.Display()
                    clsSysAPI.SetForegroundWindow(hActive)
                    clsSysAPI.SetActiveWindow(hActive)
                Catch ex As Exception
                    MsgBox("Error finding task " & lOid & ": " & ex.Message)
                Finally
                    If Not ts Is Nothing Then ts.Dispose()
                    ts = Nothing
                End Try
                '-----------------------------------------------------
                PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
                SetListViewSelection(lstList3, CStr(lOid))
            End If

        Catch ex As Exception
            MsgBox("Error showing details: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Creates an appointment or task for the current pane and shows it. It then rebuilds that list
    ''' and selects the new item by the Oid read after Display.
    ''' </summary>
    Private Sub btnNew2_Click()
        Dim lOid As Integer
        Dim hActive As IntPtr

        Dim oAp As InTheHand.PocketOutlook.Appointment
        Dim ts As InTheHand.PocketOutlook.Task

        Try
            If RequestProcessesStop() Then Exit Sub

            '---------------------------------------------------------
            If iTabPane = 1 Then
                'create
                hActive = clsSysAPI.GetActiveWindow()
                oAp = Nothing
                Try
                    oAp = pOLA.CreateAppointment
                    oAp.Display()
                    lOid = oAp.Oid
                    ' Disposing and clearing the object here leaves nothing for Finally, which
                    ' only disposes it on the failure path.
                    oAp.Dispose() : oAp = Nothing
                    clsSysAPI.SetForegroundWindow(hActive)
                    clsSysAPI.SetActiveWindow(hActive)
                    PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)
                    SetListViewSelection(lstList2, CStr(lOid))
                Catch ex As Exception
                    MsgBox("Error creating appointment: " & ex.Message)
                Finally
                    If Not oAp Is Nothing Then oAp.Dispose()
                    oAp = Nothing
                End Try
            ElseIf iTabPane = 2 Then
                hActive = clsSysAPI.GetActiveWindow()
                ts = Nothing
                Try
                    ts = pOLA.CreateTask
                    ts.Display()
                    lOid = ts.Oid
                    ts.Dispose() : ts = Nothing
                    clsSysAPI.SetForegroundWindow(hActive)
                    clsSysAPI.SetActiveWindow(hActive)
                    PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
                    SetListViewSelection(lstList3, CStr(lOid))
                Catch ex As Exception
                    MsgBox("Error creating task: " & ex.Message)
                Finally
                    If Not ts Is Nothing Then ts.Dispose()
                    ts = Nothing
                End Try
            End If

        Catch ex As Exception
            MsgBox("Error creating item: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the selected appointment. For a task, it marks an open task complete, or deletes it
    ''' if it is already complete. Link rows in the local database are removed before the Outlook
    ''' item.
    ''' </summary>
    Private Sub btnDelete2_Click()
        Dim oAp As InTheHand.PocketOutlook.Appointment
        Dim ts As InTheHand.PocketOutlook.Task
        Dim lOid As Integer
        Dim sSQL As String
        Dim sCap As String
        Dim bC As Boolean

        Try
            If RequestProcessesStop() Then Exit Sub

            '--------------------------------------------------------------
            If iTabPane = 1 Then
                'delete
                If lstList2.SelectedIndices.Count = 0 Then Exit Sub
                ' The key is the appointment's Oid, and the user confirms before any row is
                ' deleted.
                lOid = GetSelectedLVIKey(lstList2)
                sCap = "Are you sure you want to delete appointment '" & GetSelectedLVI(lstList2).Text & "'?"
                If Not ShowConfirm(sCap) Then Exit Sub

                '-------------------------------------
                sSQL = "DELETE FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lOid
                AdoUpdate(sSQL)
                sSQL = "DELETE FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lOid
                AdoUpdate(sSQL)
                sSQL = "DELETE FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lOid
                AdoUpdate(sSQL)
                sSQL = "DELETE FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lOid
                AdoUpdate(sSQL)
                '-------------------------------------
                oAp = Nothing
                Try
                    ' If the appointment cannot be loaded, its link rows are already gone. The
                    ' error is shown and the list is rebuilt anyway.
                    oAp = pOLA.GetItemFromOid(lOid, InTheHand.PocketOutlook.ItemType.Appointment)
                    oAp.Delete()
                Catch ex As Exception
                    MsgBox("Error finding appointment " & lOid & ": " & ex.Message)
                Finally
                    If Not oAp Is Nothing Then oAp.Dispose()
                    oAp = Nothing
                End Try
                '-------------------------------------
                PopulateDateAppointsList(lstList2, dtMyPickedDate, dtMyPickedDate2, txtFilter2.Text, cbFrom2.Checked, cbTo2.Checked)

            ElseIf iTabPane = 2 Then
                'delete
                If lstList3.SelectedIndices.Count = 0 Then Exit Sub
                lOid = GetSelectedLVIKey(lstList3)
                '-----------------------------------------
                ts = Nothing
                Try
                    ts = pOLA.GetItemFromOid(lOid, InTheHand.PocketOutlook.ItemType.Task)
                    ' The task is loaded before asking because the prompt depends on it: an open
                    ' task is only marked complete, and pressing again on a completed task deletes
                    ' it. bC records which of the two was confirmed.
                    If ts.Complete Then
                        sCap = "Are you sure you want to delete task '" & GetSelectedLVI(lstList3).Text & "'?"
                        bC = False
                    Else
                        sCap = "Are you sure you want to complete task '" & GetSelectedLVI(lstList3).Text & "'?"
                        bC = True
                    End If
                    ' Exit Sub inside Try still runs Finally, so the task is disposed when the
                    ' user cancels.
                    If Not ShowConfirm(sCap) Then Exit Sub

                    If bC Then
                        'complete
                        ts.Complete = True
                        ts.Save()
                        PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
                        SetListViewSelection(lstList3, CStr(lOid))
                        ' Completing returns at once after reselecting the task, so its link rows
                        ' are kept.
                        Exit Sub
                    End If

                    sSQL = "DELETE FROM TASK_CALLS WHERE TC_TASK_ID=" & lOid
                    AdoUpdate(sSQL)
                    sSQL = "DELETE FROM TASK_DOCS WHERE TD_TASK_ID=" & lOid
                    AdoUpdate(sSQL)
                    sSQL = "DELETE FROM TASK_NOTES WHERE TN_TASK_ID=" & lOid
                    AdoUpdate(sSQL)
                    sSQL = "DELETE FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lOid
                    AdoUpdate(sSQL)

                    ts.Delete()
                Catch ex As Exception
                    MsgBox("Error finding task " & lOid & ": " & ex.Message)
                    ' Only when deleting a loaded task failed are its link rows removed here.
                    ' A task that could not be loaded or completed keeps them. Running these
                    ' deletes twice does nothing more.
                    If Not ts Is Nothing And Not bC Then
                        sSQL = "DELETE FROM TASK_CALLS WHERE TC_TASK_ID=" & lOid
                        AdoUpdate(sSQL)
                        sSQL = "DELETE FROM TASK_DOCS WHERE TD_TASK_ID=" & lOid
                        AdoUpdate(sSQL)
                        sSQL = "DELETE FROM TASK_NOTES WHERE TN_TASK_ID=" & lOid
                        AdoUpdate(sSQL)
                        sSQL = "DELETE FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lOid
                        AdoUpdate(sSQL)
                    End If
                Finally
                    If Not ts Is Nothing Then ts.Dispose()
                    ts = Nothing
                End Try
                '-------------------------------------
                PopulateDateTasksList(lstList3, dtMyPickedDate, dtMyPickedDate2, txtFilter3.Text, cbFrom3.Checked, cbTo3.Checked)
            End If

        Catch ex As Exception
            MsgBox("Error deleting item: " & ex.Message)
        End Try

    End Sub

End Class
