Imports InTheHand.PocketOutlook

' The Agenda and Tasks tabs of frmMain (jobs 12-20): date ranges, preview, open, new, delete,
' complete, links and column sorting, driven through the main window's own controls.
Public Class AgendaTasksTests
    ''' <summary>
    ''' Saves before returning, so the appointment is already in the shared item store with its OID
    ''' (the first Save takes OutlookApplication.NextOid and rewrites pim.xml); callers can key
    ''' links and list selections on ap.Oid at once.
    ''' </summary>
    Private Shared Function NewAppoint(ByVal sSubject As String, ByVal dStart As Date, ByVal dEnd As Date) As Appointment
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = sSubject : ap.Start = dStart : ap.End = dEnd
        ap.Save()
        Return ap
    End Function

    ''' <summary>
    ''' Works like NewAppoint for a task: it is saved once, so it has its OID. Complete, Importance
    ''' and the other properties keep their defaults until a caller sets them and saves again.
    ''' </summary>
    Private Shared Function NewTask(ByVal sSubject As String, ByVal dStart As Date, ByVal dDue As Date) As Task
        Dim ts As Task = pOLA.CreateTask
        ts.Subject = sSubject : ts.StartDate = dStart : ts.DueDate = dDue
        ts.Save()
        Return ts
    End Function

    ' The main window on the given tab (1 agenda, 2 tasks).
    Private Shared Function OpenMain(ByVal iTab As Integer) As frmMain
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        frm.tabPane.SelectedIndex = iTab
        Return frm
    End Function

    ''' <summary>
    ''' Joins the item texts in display order with commas, so each assertion checks order as well as
    ''' membership; an empty list gives "".
    ''' </summary>
    Private Shared Function Names(ByVal lst As ListView) As String
        Dim s As New List(Of String)
        For Each it As ListViewItem In lst.Items
            s.Add(it.Text)
        Next
        Return String.Join(",", s)
    End Function

    Private Shared Sub SelectKey(ByVal lst As ListView, ByVal lOid As Integer)
        For Each it As ListViewItem In lst.Items
            ' Compares the OID as text with the last column, where the list keeps each item's key.
            ' Every other item is deselected, and if no key matches, no item stays selected.
            it.Selected = (it.SubItems(lst.Columns.Count - 1).Text = CStr(lOid))
        Next
    End Sub

    <Fact>
    Public Sub AgendaShowsTheAppointmentsOfTheDateRange()
        Fresh()
        NewAppoint("Before", #5/20/2030 10:00:00 AM#, #5/20/2030 11:00:00 AM#)
        NewAppoint("Inside", #6/5/2030 10:00:00 AM#, #6/5/2030 11:00:00 AM#)
        NewAppoint("After", #6/20/2030 10:00:00 AM#, #6/20/2030 11:00:00 AM#)
        ' A pattern is added after this one's first Save. The second Save keeps the OID and only
        ' writes the store again, this time with a RecurrencePattern element.
        Dim wk As Appointment = NewAppoint("Weekly", #1/1/2030 9:00:00 AM#, #1/1/2030 9:30:00 AM#)
        wk.RecurrencePattern.RecurrenceType = RecurrenceType.Weekly
        wk.RecurrencePattern.PatternStartDate = #1/1/2030#
        wk.Save()
        Dim frm As frmMain = OpenMain(1)
        ' A start after the end moves the end to it; the range can then be widened.
        frm.m_picker2.Value = #6/1/2030#
        Assert.Equal(#6/1/2030#, frm.m_picker22.Value)
        ' The range is 6/1–6/1, so none of the three dated appointments falls inside it, yet the
        ' recurring one (started 1/1/2030) is listed. It stays listed, and comes last, in every
        ' list this test checks.
        Assert.Equal("Weekly", Names(frm.lstList2))
        ' The range 6/1–6/10 takes in Inside (6/5) but not Before (5/20) or After (6/20).
        frm.m_picker22.Value = #6/10/2030#
        Assert.Equal("Inside,Weekly", Names(frm.lstList2))
        ' "INS" finds "Inside", so the filter ignores case here. It also drops Weekly.
        frm.txtFilter2.Text = "INS"
        frm.btnFilter2.PerformClick()
        Assert.Equal("Inside", Names(frm.lstList2))
        ' The cleared text is not applied through btnFilter2. Weekly comes back at the next
        ' check-box change, so the rebuild that change causes reads the box as it stands.
        frm.txtFilter2.Text = ""
        ' As a click does: Mono raises CheckStateChanged for CheckState, not for Checked.
        frm.cbFrom2.CheckState = CheckState.Unchecked
        ' With no lower bound, Before (5/20) joins the list; After (6/20) is still past the 6/10
        ' end.
        Assert.Equal("Before,Inside,Weekly", Names(frm.lstList2))
        frm.cbTo2.CheckState = CheckState.Unchecked
        Assert.Equal("Before,Inside,After,Weekly", Names(frm.lstList2))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub TasksShowsTheTasksOfTheDateRange()
        Fresh()
        ' The task spans are Early 5/1–5/20, Running 5/25–6/3 and Later 6/15–6/30.
        NewTask("Early", #5/1/2030#, #5/20/2030#)
        NewTask("Running", #5/25/2030#, #6/3/2030#)
        NewTask("Later", #6/15/2030#, #6/30/2030#)
        Dim frm As frmMain = OpenMain(2)
        frm.m_picker3.Value = #6/20/2030#
        ' Only Later's span covers 6/20.
        Assert.Equal("Later", Names(frm.lstList3))
        ' An end before the start moves the start to it.
        frm.m_picker32.Value = #6/10/2030#
        Assert.Equal(#6/10/2030#, frm.m_picker3.Value)
        ' The range 6/10–6/10 falls between Running's due date (6/3) and Later's start (6/15), so
        ' no task shows.
        Assert.Equal("", Names(frm.lstList3))
        frm.m_picker3.Value = #6/1/2030#
        ' With the range 6/1–6/10, Running is listed though it started 5/25, so a task shows when
        ' its span overlaps the range. Early ended on 5/20 and Later starts after 6/10, so both
        ' stay out.
        Assert.Equal("Running", Names(frm.lstList3))
        frm.cbTo3.CheckState = CheckState.Unchecked
        ' With no upper bound, Later joins the list; Early still ends before the 6/1 start.
        Assert.Equal("Running,Later", Names(frm.lstList3))
        ' Left open on this tab over midnight on yesterday's range: the timer moves it to today.
        frm.m_picker32.Value = Today.AddDays(-1)
        ' Sets the private date of the last picker change to yesterday through reflection, since
        ' the window cannot be left open over a real midnight.
        GetType(frmMain).GetField("dtLastChangedPickedDate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, Today.AddDays(-1))
        ' Runs the hourly timer's handler by name through Raise, instead of waiting for the timer
        ' to fire.
        Raise(frm, "tmrHour_Tick")
        Assert.Equal(Today, frm.m_picker3.Value)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub SelectingAnItemPreviewsItAndCountsItsLinks()
        Fresh()
        ' Lunch runs from 12:00 to 13:00 today at Cafe. The link rows below are written straight
        ' into the tables, keyed on its OID.
        Dim ap As Appointment = NewAppoint("Lunch", Today.AddHours(12), Today.AddHours(13))
        ap.Location = "Cafe" : ap.Save()
        AdoUpdate("INSERT INTO APPOINT_NOTES (AN_ID, AN_APPOINT_ID, AN_SUBJECT) VALUES (1, " & ap.Oid & ", 'n')")
        AdoUpdate("INSERT INTO APPOINT_DOCS (AD_ID, AD_APPOINT_ID, AD_URL) VALUES (1, " & ap.Oid & ", 'a')")
        AdoUpdate("INSERT INTO APPOINT_DOCS (AD_ID, AD_APPOINT_ID, AD_URL) VALUES (2, " & ap.Oid & ", 'b')")
        ' Importance is set to High and saved before the window opens; the details pane then shows
        ' it as "High Priority".
        Dim ts As Task = NewTask("Report", Today, Today)
        ts.Importance = Importance.High : ts.Save()
        ' Adds a contact link to contact 5 for the task only. No contact 5 is created, yet the row
        ' still counts.
        AdoUpdate("INSERT INTO TASKS_CONTACTS (TC_ID, TC_TASK_ID, TC_CONTACT_ID, TC_ROLE, TC_STATUS) VALUES (1, " & ts.Oid & ", 5, 1, 1)")
        Dim frm As frmMain = OpenMain(1)
        SelectKey(frm.lstList2, ap.Oid)
        ' The two spaces between the subject and "at" are part of the expected text.
        Assert.StartsWith("Lunch  at Cafe - from ", frm.txtDetails2.Text)
        Assert.Equal("Notes: 1", frm.mnuNotes2.Text)
        Assert.Equal("Docs: 2", frm.mnuDocs2.Text)
        Assert.Equal("Contacts: 0", frm.mnuContacts2.Text)
        frm.tabPane.SelectedIndex = 2
        SelectKey(frm.lstList3, ts.Oid)
        Assert.StartsWith("Report - from ", frm.txtDetails3.Text)
        Assert.Contains("High Priority", frm.txtDetails3.Text)
        ' The same menu items serve both tabs. After the switch, mnuContacts2 and mnuCalls2 show
        ' the task's counts: 1 from its TASKS_CONTACTS row and 0 calls.
        Assert.Equal("Contacts: 1", frm.mnuContacts2.Text)
        Assert.Equal("Calls: 0", frm.mnuCalls2.Text)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub OpeningAnItemRebuildsTheListAndKeepsItSelected()
        Fresh()
        NewAppoint("First", Today.AddHours(8), Today.AddHours(9))
        Dim ap As Appointment = NewAppoint("Second", Today.AddHours(10), Today.AddHours(11))
        Dim frm As frmMain = OpenMain(1)
        SelectKey(frm.lstList2, ap.Oid)
        ' Load reads the store again; the item the list shows is changed as in Outlook's form.
        CType(pOLA.GetItemFromOid(ap.Oid, ItemType.Appointment), Appointment).Subject = "Changed"
        ' The list is rebuilt after the item is opened, and the rebuilt list shows the changed
        ' subject.
        frm.mnuView2.PerformClick()
        Assert.Equal("First,Changed", Names(frm.lstList2))
        ' The selection follows the reopened item by its key, though it is now the second row of a
        ' new list.
        Assert.Equal("Changed", GetSelectedLVI(frm.lstList2).Text)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub NewCreatesAnAppointmentOrATaskAndSelectsIt()
        Fresh()
        Dim frm As frmMain = OpenMain(1)
        frm.mnuNew2.PerformClick()
        Assert.Equal(1, pOLA.Calendar.Items.Count)
        ' The new appointment is the only one in the calendar, and its OID is the key of the
        ' selected row.
        Assert.Equal(CStr(pOLA.Calendar.Items(0).Oid), GetSelectedLVIKey(frm.lstList2))
        frm.tabPane.SelectedIndex = 2
        ' The same menu item on the tasks tab creates a task instead, so the tab in front decides
        ' which kind of item is made.
        frm.mnuNew2.PerformClick()
        Assert.Equal(1, pOLA.Tasks.Items.Count)
        Assert.Equal(CStr(pOLA.Tasks.Items(0).Oid), GetSelectedLVIKey(frm.lstList3))
        ' The new task's list text is "Task".
        Assert.Equal("Task", GetSelectedLVI(frm.lstList3).Text)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub SortingByAColumnClick()
        Fresh()
        NewAppoint("b", #6/5/2030 10:00:00 AM#, #6/5/2030 11:00:00 AM#)
        NewAppoint("C", #6/1/2030 10:00:00 AM#, #6/1/2030 11:00:00 AM#)
        NewAppoint("a", #6/10/2030 10:00:00 AM#, #6/10/2030 11:00:00 AM#)
        ' Seven appointments are saved and then deleted, using up OIDs 4 to 10. Delete removes an
        ' item but does not lower NextOid, so d gets 11. As text, "11" would sort between "1" and
        ' "2", and the number sort below rules that out.
        For i As Integer = 4 To 10
            NewAppoint("x" & i, #1/1/2031#, #1/1/2031#).Delete()
        Next
        NewAppoint("d", #6/2/2030 10:00:00 AM#, #6/2/2030 11:00:00 AM#)
        Dim frm As frmMain = OpenMain(1)
        frm.cbFrom2.CheckState = CheckState.Unchecked
        frm.cbTo2.CheckState = CheckState.Unchecked
        ' lstList2_ColumnClick is private, so it is reached through reflection and called with the
        ' list and a ColumnClickEventArgs, as a header click would call it.
        Dim click As Reflection.MethodInfo = GetType(frmMain).GetMethod("lstList2_ColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim Sort As Action(Of Integer) = Sub(iCol As Integer) click.Invoke(frm, New Object() {frm.lstList2, New ColumnClickEventArgs(iCol)})
        ' With both bounds unchecked, all four are listed in OID order, not by date.
        Assert.Equal("b,C,a,d", Names(frm.lstList2))
        ' Text: the first column starts ascending, so a click sorts it descending, then ascending.
        Sort(0)
        ' d comes before C and C before b, so the text compare ignores case; an ordinal compare
        ' would put C after all the lower-case letters.
        Assert.Equal("d,C,b,a", Names(frm.lstList2))
        Sort(0)
        Assert.Equal("a,b,C,d", Names(frm.lstList2))
        ' Date: by date, not by text.
        Sort(1)
        ' A new column's first click sorts ascending: 6/1 (C), 6/2 (d), 6/5 (b), 6/10 (a).
        Assert.Equal("C,d,b,a", Names(frm.lstList2))
        Sort(1)
        Assert.Equal("a,b,d,C", Names(frm.lstList2))
        ' Number: the hidden key (OIDs 1, 2, 3, 11) sorts as a number.
        Sort(3)
        ' Ascending by key is 1, 2, 3, 11. A text sort would give b,d,C,a, with "11" second.
        Assert.Equal("b,C,a,d", Names(frm.lstList2))
        Sort(3)
        ' Descending by key is 11, 3, 2, 1.
        Assert.Equal("d,a,C,b", Names(frm.lstList2))
        frm.Dispose()
    End Sub
    ' Adds a row as the link screens do: AddNew, fields, Update.
    Private Shared Sub AddRow(ByVal sTable As String, ByVal ParamArray vPairs() As Object)
        Dim rs = AdoSelectDyn("SELECT * FROM " & sTable)
        rs.AddNew()
        ' vPairs alternates field name and value, so it must have an even count; an odd count
        ' fails on vPairs(i + 1) for the last name.
        For i As Integer = 0 To UBound(vPairs) Step 2
            rs.Fields(vPairs(i)).Value = vPairs(i + 1)
        Next
        rs.Update()
        rs.Close()
    End Sub

    ' Adds one call, note and document row, and a contact link, for an appointment ("A") or a task ("T").
    Private Shared Sub AddLinks(ByVal sKind As String, ByVal lOid As Integer, ByVal lContact As Integer)
        ' "A" picks the APPOINT tables; any other kind picks the TASK tables.
        Dim sP As String = IIf(sKind = "A", "APPOINT", "TASK")
        Dim sId As String = IIf(sKind = "A", "_APPOINT_ID", "_TASK_ID")
        ' Each column name is the kind letter, then the table letter, then the suffix: for "T",
        ' the notes row goes to TASK_NOTES as TN_ID, TN_TASK_ID, TN_SUBJECT and so on.
        AddRow(sP & "_CALLS", sKind & "C_ID", AdoGetID(sP & "_CALLS"), sKind & "C" & sId, lOid, sKind & "C_SUBJECT", "c", sKind & "C_DATE", Now, sKind & "C_DETAILS", "", sKind & "C_OPEN", True)
        AddRow(sP & "_NOTES", sKind & "N_ID", AdoGetID(sP & "_NOTES"), sKind & "N" & sId, lOid, sKind & "N_SUBJECT", "n", sKind & "N_DATE", Now, sKind & "N_NOTE", "")
        AddRow(sP & "_DOCS", sKind & "D_ID", AdoGetID(sP & "_DOCS"), sKind & "D" & sId, lOid, sKind & "D_URL", "\My Documents\d.txt", sKind & "D_DESC", "d", sKind & "D_DATE", Now)
        ' The contacts table takes the plural prefix (APPOINTS_, TASKS_) and the same two-letter
        ' column prefix as the calls table. Each AddLinks call adds exactly four rows for the OID.
        AddRow(sP & "S_CONTACTS", sKind & "C_ID", AdoGetID(sP & "S_CONTACTS"), sKind & "C" & sId, lOid, sKind & "C_CONTACT_ID", lContact, sKind & "C_ROLE", 1, sKind & "C_STATUS", 1, sKind & "C_NOTE", "")
    End Sub

    Private Shared Function CountLinks(ByVal sKind As String, ByVal lOid As Integer) As Integer
        Dim sP As String = IIf(sKind = "A", "APPOINT", "TASK")
        Dim sId As String = IIf(sKind = "A", "_APPOINT_ID=", "_TASK_ID=") & lOid
        ' Builds the table and column names the same way as AddLinks. For "A" and OID 3 it counts
        ' APPOINT_CALLS WHERE AC_APPOINT_ID=3, and so on through APPOINTS_CONTACTS; after one
        ' AddLinks call the sum is 4.
        Return AdoGetRowCount("SELECT * FROM " & sP & "_CALLS WHERE " & sKind & "C" & sId) + _
            AdoGetRowCount("SELECT * FROM " & sP & "_NOTES WHERE " & sKind & "N" & sId) + _
            AdoGetRowCount("SELECT * FROM " & sP & "_DOCS WHERE " & sKind & "D" & sId) + _
            AdoGetRowCount("SELECT * FROM " & sP & "S_CONTACTS WHERE " & sKind & "C" & sId)
    End Function

    ' btnDelete2_Click asks first (a message box), so its steps after a Yes run here as it runs them.
    <Fact>
    Public Sub DeletingAnAppointmentRemovesItAndOnlyItsLinks()
        Fresh()
        Dim ap As Appointment = NewAppoint("Gone", Today.AddHours(8), Today.AddHours(9))
        Dim keep As Appointment = NewAppoint("Kept", Today.AddHours(10), Today.AddHours(11))
        ' Both appointments get the same four links to contact 7, so the counts below show that
        ' the deletions went by OID alone.
        AddLinks("A", ap.Oid, 7) : AddLinks("A", keep.Oid, 7)
        Dim frm As frmMain = OpenMain(1)
        Dim lOid As Integer = ap.Oid
        AdoUpdate("DELETE FROM APPOINT_CALLS WHERE AC_APPOINT_ID=" & lOid)
        AdoUpdate("DELETE FROM APPOINT_DOCS WHERE AD_APPOINT_ID=" & lOid)
        AdoUpdate("DELETE FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & lOid)
        AdoUpdate("DELETE FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & lOid)
        pOLA.GetItemFromOid(lOid, ItemType.Appointment).Delete()
        ' Rebuilds the list with the window's own range, filter and check boxes, as after the
        ' delete; nothing else refreshes it in this test.
        PopulateDateAppointsList(frm.lstList2, frm.m_picker2.Value, frm.m_picker22.Value, frm.txtFilter2.Text, frm.cbFrom2.Checked, frm.cbTo2.Checked)
        Assert.Equal("Kept", Names(frm.lstList2))
        Assert.Equal(0, CountLinks("A", lOid))
        ' The other appointment keeps all four of its rows.
        Assert.Equal(4, CountLinks("A", keep.Oid))
        frm.Dispose()
    End Sub

    ' btnDelete2_Click on the tasks tab asks too; these are its steps after a Yes: complete an open
    ' task, then delete the completed one with its links.
    <Fact>
    Public Sub CompletingThenDeletingATask()
        Fresh()
        Dim ts As Task = NewTask("Report", Today, Today)
        AddLinks("T", ts.Oid, 7)
        Dim frm As frmMain = OpenMain(2)
        Dim lOid As Integer = ts.Oid
        ' Fetches the task again by OID; this returns the same object Save put in the store.
        ts = pOLA.GetItemFromOid(lOid, ItemType.Task)
        Assert.False(ts.Complete)
        ' No completion date is set, so the Task class's Complete setter stamps today's date,
        ' which the details text checked below ends with.
        ts.Complete = True
        ts.Save()
        PopulateDateTasksList(frm.lstList3, frm.m_picker3.Value, frm.m_picker32.Value, frm.txtFilter3.Text, frm.cbFrom3.Checked, frm.cbTo3.Checked)
        ' Selecting the row by its key string fills txtDetails3, which the assertions below read.
        SetListViewSelection(frm.lstList3, CStr(lOid))
        Assert.Equal(16, GetSelectedLVI(frm.lstList3).ImageIndex)
        Assert.EndsWith(" - Completed on " & FormatDateTime(Today, DateFormat.ShortDate), frm.txtDetails3.Text)
        ' Read back after the Save, the task is still complete.
        ts = pOLA.GetItemFromOid(lOid, ItemType.Task)
        Assert.True(ts.Complete)
        AdoUpdate("DELETE FROM TASK_CALLS WHERE TC_TASK_ID=" & lOid)
        AdoUpdate("DELETE FROM TASK_DOCS WHERE TD_TASK_ID=" & lOid)
        AdoUpdate("DELETE FROM TASK_NOTES WHERE TN_TASK_ID=" & lOid)
        AdoUpdate("DELETE FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & lOid)
        ts.Delete()
        PopulateDateTasksList(frm.lstList3, frm.m_picker3.Value, frm.m_picker32.Value, frm.txtFilter3.Text, frm.cbFrom3.Checked, frm.cbTo3.Checked)
        ' The completed task was the only one, so the rebuilt list is empty.
        Assert.Equal(0, frm.lstList3.Items.Count)
        Assert.Equal(0, CountLinks("T", lOid))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub LinksScreensShowTheLinksOfTheSelectedItem()
        Fresh()
        Dim c As Contact = pOLA.CreateContact
        c.FirstName = "Ann" : c.LastName = "Lee" : c.Save()
        Dim ap As Appointment = NewAppoint("Meeting", Today.AddHours(8), Today.AddHours(9))
        Dim ts As Task = NewTask("Report", Today, Today)
        ' Both items are linked to the contact Ann Lee, so each contacts screen lists her as
        ' "Ann".
        AddLinks("A", ap.Oid, c.Oid) : AddLinks("T", ts.Oid, c.Oid)
        Dim frm As frmMain = OpenMain(1)
        SelectKey(frm.lstList2, ap.Oid)
        Dim sSeen As String = ""
        ' Each WhenShown callback is set before the click that opens that screen and appends what
        ' the screen lists to sSeen, so the final string records which screens opened and in what
        ' order.
        WhenShown(Of frmViewContacts)(Sub(f) sSeen &= Names(f.lstList) & ";")
        frm.mnuContacts2.PerformClick()
        WhenShown(Of frmViewCalls)(Sub(f) sSeen &= Names(f.lstListNotes) & ";")
        frm.mnuCalls2.PerformClick()
        ' The docs screen is checked by its row count: the 1 document AddLinks added.
        WhenShown(Of frmViewDocs)(Sub(f) sSeen &= f.lstDocs.Items.Count & ";")
        frm.mnuDocs2.PerformClick()
        ' A note added on the notes screen shows in the caption once it closes.
        WhenShown(Of frmViewNotes)(Sub(f)
                                       sSeen &= Names(f.lstListNotes) & ";"
                                       ' mnuNew on the notes screen adds a second note row for the
                                       ' appointment, which the caption and row count below show.
                                       f.mnuNew.PerformClick()
                                   End Sub)
        frm.mnuNotes2.PerformClick()
        ' One entry per screen, in click order: the contact's first name, the call subject "c",
        ' one document, the note subject "n".
        Assert.Equal("Ann;c;1;n;", sSeen)
        Assert.Equal("Notes: 2", frm.mnuNotes2.Text)
        Assert.Equal(2, AdoGetRowCount("SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & ap.Oid))
        frm.tabPane.SelectedIndex = 2
        SelectKey(frm.lstList3, ts.Oid)
        ' On the tasks tab, the same menu items open the screens for the selected task's links.
        WhenShown(Of frmViewCalls)(Sub(f) sSeen &= Names(f.lstListNotes) & ";")
        frm.mnuCalls2.PerformClick()
        WhenShown(Of frmViewContacts)(Sub(f) sSeen &= Names(f.lstList) & ";")
        frm.mnuContacts2.PerformClick()
        ' The task's screens add "c" and "Ann" after the four appointment entries.
        Assert.Equal("Ann;c;1;n;c;Ann;", sSeen)
        Assert.Equal("Contacts: 1", frm.mnuContacts2.Text)
        frm.Dispose()
    End Sub
End Class
