' Fills a ListView with the contacts, appointments and tasks in the Pocket Outlook session that
' match a search string, and opens the item behind a chosen row. PopulateSearchList runs its three
' loops in turn under the ciProcSearchList process guard, so a stop request can end a loop early.
' It passes each item's Oid to NewListViewItem. ShowSearchItemDetails then uses the row's icon
' index to choose the item kind and reads the Oid back from the row's last subitem, so it depends
' on that row layout.
Imports InTheHand.PocketOutlook
Imports System.Windows.Forms.Cursor

Module modSearch

    Public Sub PopulateSearchList(ByVal sSearch As String, ByRef lst As ListView)

        Dim al As ArrayList
        Dim lType As Integer
        Dim sName As String
        Dim lvi As ListViewItem
        ' Only index 1 is ever set, as the second column text; index 0 is left empty.
        Dim aText(1) As String
        Dim oContact As Contact
        Dim oAppoint As Appointment
        Dim oTask As Task
        Dim sVal As String

        ' Returns before the Try, so EndProcess is only called once BegProcess has succeeded.
        If BegProcess(ciProcSearchList) = False Then Exit Sub

        Try

            Current = Cursors.WaitCursor

            lst.Items.Clear()

            al = New ArrayList

            '/ find contacts, companies
            For Each oContact In pOLA.Contacts.Items
                ' Exit For leaves only this loop; the appointment and task loops check again on
                ' their own first item.
                If ShouldProcessStop(ciProcSearchList) = True Then Exit For
                If IsContactShown(oContact, sSearch) Then
                    ' Companies are listed under their company name and people under
                    ' GetContactName, but both show the company name as the second column.
                    If IsCompany(oContact) = True Then
                        lType = ciIconTypeCompany
                        sName = oContact.CompanyName
                    Else
                        lType = ciIconTypePerson
                        sName = GetContactName(oContact)
                    End If
                    aText(1) = oContact.CompanyName
                    lvi = NewListViewItem(oContact.Oid, sName, lType, aText)
                    lst.Items.Add(lvi)
                    al.Add(oContact.Oid)
                    ' Lets the UI repaint and handle input, such as a stop request, between
                    ' matches.
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next oContact

            '/ find appointments
            For Each oAppoint In pOLA.Calendar.Items
                If ShouldProcessStop(ciProcSearchList) = True Then Exit For
                If IsAppointmentShown(oAppoint, sSearch) Then
                    lType = GetAppointIcon(oAppoint)
                    sName = GetAppointName(oAppoint)
                    ' The date column is blank when IsDateOk rejects the start; appointments pass
                    ' True to GetGeneralDate, tasks pass False.
                    If IsDateOk(oAppoint.Start) Then
                        aText(1) = GetGeneralDate(oAppoint.Start, True)
                    Else
                        aText(1) = ""
                    End If

                    '/ add diff
                    sVal = GetAppointDiff(oAppoint)
                    ' The difference is joined after the date, giving "date, diff"; if the date
                    ' was blank the text starts with ", ".
                    If Len(sVal) > 0 Then
                        aText(1) = aText(1) & ", " & sVal
                    End If
                    lvi = NewListViewItem(oAppoint.Oid, sName, lType, aText)
                    lst.Items.Add(lvi)
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next oAppoint

            '/ find tasks
            For Each oTask In pOLA.Tasks.Items
                If ShouldProcessStop(ciProcSearchList) = True Then Exit For
                If IsTaskShown(oTask, sSearch) Then
                    sName = GetTaskName(oTask)
                    If oTask.Complete = True Then
                        lType = ciIconTaskOff
                    Else
                        lType = ciIconTaskOn
                    End If
                    If IsDateOk(oTask.StartDate) Then
                        aText(1) = GetGeneralDate(oTask.StartDate, False)
                    Else
                        aText(1) = ""
                    End If

                    '/ add diff
                    sVal = GetTaskDiff(oTask)
                    If Len(sVal) > 0 Then
                        aText(1) = aText(1) & ", " & sVal
                    End If
                    lvi = NewListViewItem(oTask.Oid, sName, lType, aText)
                    lst.Items.Add(lvi)
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next oTask

            Current = Cursors.Default
        Catch ex As System.Exception
            ' The cursor is reset on both paths, and the Finally block releases the process guard
            ' even after an error.
            Current = Cursors.Default
            MsgBox("Error searching items: " & ex.Message)
        Finally
            EndProcess(ciProcSearchList)
        End Try

    End Sub

    Public Sub ShowSearchItemDetails(ByRef lvi As ListViewItem)

        Dim hActive As IntPtr
        Dim ret As Integer
        Dim lType As Integer
        Dim lCol As Integer
        Dim lOID As Integer
        Dim oAppoint As Appointment
        Dim oTask As Task
        Dim frm As frmProfile

        ' Taken before any dialog opens so focus can be handed back at the end.
        hActive = clsSysAPI.GetActiveWindow

        Try

            lType = lvi.ImageIndex
            lCol = lvi.SubItems.Count - 1
            ' The subitem text is converted to Integer implicitly; text that is not numeric throws
            ' and is reported by the Catch.
            lOID = lvi.SubItems(lCol).Text
            Select Case lType
                Case ciIconTypeCompany, ciIconTypePerson
                    ' bSelItemCompany and lSelItemOID are set before frmProfile is created, since
                    ' the form is given no arguments here.
                    If lType = ciIconTypeCompany Then
                        bSelItemCompany = True
                    Else
                        bSelItemCompany = False
                    End If
                    lSelItemOID = lOID
                    Current = Cursors.WaitCursor
                    frm = New frmProfile
                    Current = Cursors.Default
                    ' Blocks until the profile form closes, then the form is disposed.
                    frm.ShowDialog()
                    frm.Dispose()
                    frm = Nothing
                ' Any of the five appointment icons leads here; rows with an icon not listed in
                ' any Case do nothing.
                Case ciIconAppointOff, ciIconAppointOn, ciIconAppointAllday, ciIconAppointRecurring, ciIconAppointPrivate
                    oAppoint = pOLA.GetItemFromOid(lOID, ItemType.Appointment)
                    oAppoint.Display()
                Case ciIconTaskOff, ciIconTaskOn
                    oTask = pOLA.GetItemFromOid(lOID, ItemType.Task)
                    oTask.Display()
            End Select

        Catch ex As System.Exception
            MsgBox("Error showing item: " & ex.Message)
        End Try

        ' Outside the Try, so the earlier window is restored even after an error.
        ret = clsSysAPI.SetForegroundWindow(hActive)
        clsSysAPI.SetActiveWindow(hActive)

    End Sub


End Module
