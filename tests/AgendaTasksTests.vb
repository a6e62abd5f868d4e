Imports InTheHand.PocketOutlook

' The Agenda and Tasks tabs of frmMain (jobs 12-20): date ranges, preview, open, new, delete,
' complete, links and column sorting, driven through the main window's own controls.
Public Class AgendaTasksTests
    Private Shared Function NewAppoint(ByVal sSubject As String, ByVal dStart As Date, ByVal dEnd As Date) As Appointment
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = sSubject : ap.Start = dStart : ap.End = dEnd
        ap.Save()
        Return ap
    End Function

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

    Private Shared Function Names(ByVal lst As ListView) As String
        Dim s As New List(Of String)
        For Each it As ListViewItem In lst.Items
            s.Add(it.Text)
        Next
        Return String.Join(",", s)
    End Function

    Private Shared Sub SelectKey(ByVal lst As ListView, ByVal lOid As Integer)
        For Each it As ListViewItem In lst.Items
            it.Selected = (it.SubItems(lst.Columns.Count - 1).Text = CStr(lOid))
        Next
    End Sub

    <Fact>
    Public Sub AgendaShowsTheAppointmentsOfTheDateRange()
        Fresh()
        NewAppoint("Before", #5/20/2030 10:00:00 AM#, #5/20/2030 11:00:00 AM#)
        NewAppoint("Inside", #6/5/2030 10:00:00 AM#, #6/5/2030 11:00:00 AM#)
        NewAppoint("After", #6/20/2030 10:00:00 AM#, #6/20/2030 11:00:00 AM#)
        Dim wk As Appointment = NewAppoint("Weekly", #1/1/2030 9:00:00 AM#, #1/1/2030 9:30:00 AM#)
        wk.RecurrencePattern.RecurrenceType = RecurrenceType.Weekly
        wk.RecurrencePattern.PatternStartDate = #1/1/2030#
        wk.Save()
        Dim frm As frmMain = OpenMain(1)
        ' An end date before the start moves the start to it; the start then widens the range.
        frm.m_picker22.Value = #6/10/2030#
        frm.m_picker2.Value = #6/1/2030#
        Assert.Equal("Inside,Weekly", Names(frm.lstList2))
        frm.cbFrom2.CheckState = CheckState.Unchecked
        Assert.Equal("Before,Inside,Weekly", Names(frm.lstList2))
        frm.cbTo2.CheckState = CheckState.Unchecked
        Assert.Equal("Before,Inside,After,Weekly", Names(frm.lstList2))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub TasksShowsTheTasksOfTheDateRange()
        Fresh()
        NewTask("Early", #5/1/2030#, #5/20/2030#)
        NewTask("Running", #5/25/2030#, #6/3/2030#)
        NewTask("Later", #6/15/2030#, #6/30/2030#)
        Dim frm As frmMain = OpenMain(2)
        frm.m_picker32.Value = #6/10/2030#
        frm.m_picker3.Value = #6/1/2030#
        Assert.Equal("Running", Names(frm.lstList3))
        frm.cbTo3.CheckState = CheckState.Unchecked
        Assert.Equal("Running,Later", Names(frm.lstList3))
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub SelectingAnItemPreviewsItAndCountsItsLinks()
        Fresh()
        Dim ap As Appointment = NewAppoint("Lunch", Today.AddHours(12), Today.AddHours(13))
        ap.Location = "Cafe" : ap.Save()
        AdoUpdate("INSERT INTO APPOINT_NOTES (AN_ID, AN_APPOINT_ID, AN_SUBJECT) VALUES (1, " & ap.Oid & ", 'n')")
        AdoUpdate("INSERT INTO APPOINT_DOCS (AD_ID, AD_APPOINT_ID, AD_URL) VALUES (1, " & ap.Oid & ", 'a')")
        AdoUpdate("INSERT INTO APPOINT_DOCS (AD_ID, AD_APPOINT_ID, AD_URL) VALUES (2, " & ap.Oid & ", 'b')")
        Dim ts As Task = NewTask("Report", Today, Today)
        ts.Importance = Importance.High : ts.Save()
        AdoUpdate("INSERT INTO TASKS_CONTACTS (TC_ID, TC_TASK_ID, TC_CONTACT_ID, TC_ROLE, TC_STATUS) VALUES (1, " & ts.Oid & ", 5, 1, 1)")
        Dim frm As frmMain = OpenMain(1)
        SelectKey(frm.lstList2, ap.Oid)
        Assert.StartsWith("Lunch  at Cafe - from ", frm.txtDetails2.Text)
        Assert.Equal("Notes: 1", frm.mnuNotes2.Text)
        Assert.Equal("Docs: 2", frm.mnuDocs2.Text)
        Assert.Equal("Contacts: 0", frm.mnuContacts2.Text)
        frm.tabPane.SelectedIndex = 2
        SelectKey(frm.lstList3, ts.Oid)
        Assert.StartsWith("Report - from ", frm.txtDetails3.Text)
        Assert.Contains("High Priority", frm.txtDetails3.Text)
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
        frm.mnuView2.PerformClick()
        Assert.Equal("First,Changed", Names(frm.lstList2))
        Assert.Equal("Changed", GetSelectedLVI(frm.lstList2).Text)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub NewCreatesAnAppointmentOrATaskAndSelectsIt()
        Fresh()
        Dim frm As frmMain = OpenMain(1)
        frm.mnuNew2.PerformClick()
        Assert.Equal(1, pOLA.Calendar.Items.Count)
        Assert.Equal(CStr(pOLA.Calendar.Items(0).Oid), GetSelectedLVIKey(frm.lstList2))
        frm.tabPane.SelectedIndex = 2
        frm.mnuNew2.PerformClick()
        Assert.Equal(1, pOLA.Tasks.Items.Count)
        Assert.Equal(CStr(pOLA.Tasks.Items(0).Oid), GetSelectedLVIKey(frm.lstList3))
        Assert.Equal("Task", GetSelectedLVI(frm.lstList3).Text)
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub SortingByAColumnClick()
        Fresh()
        NewAppoint("b", #6/5/2030 10:00:00 AM#, #6/5/2030 11:00:00 AM#)
        NewAppoint("C", #6/1/2030 10:00:00 AM#, #6/1/2030 11:00:00 AM#)
        NewAppoint("a", #6/10/2030 10:00:00 AM#, #6/10/2030 11:00:00 AM#)
        For i As Integer = 4 To 10
            NewAppoint("x" & i, #1/1/2031#, #1/1/2031#).Delete()
        Next
        NewAppoint("d", #6/2/2030 10:00:00 AM#, #6/2/2030 11:00:00 AM#)
        Dim frm As frmMain = OpenMain(1)
        frm.cbFrom2.CheckState = CheckState.Unchecked
        frm.cbTo2.CheckState = CheckState.Unchecked
        Dim click As Reflection.MethodInfo = GetType(frmMain).GetMethod("lstList2_ColumnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim Sort As Action(Of Integer) = Sub(iCol As Integer) click.Invoke(frm, New Object() {frm.lstList2, New ColumnClickEventArgs(iCol)})
        Assert.Equal("b,C,a,d", Names(frm.lstList2))
        ' Text: the first column starts ascending, so a click sorts it descending, then ascending.
        Sort(0)
        Assert.Equal("d,C,b,a", Names(frm.lstList2))
        Sort(0)
        Assert.Equal("a,b,C,d", Names(frm.lstList2))
        ' Date: by date, not by text.
        Sort(1)
        Assert.Equal("C,d,b,a", Names(frm.lstList2))
        Sort(1)
        Assert.Equal("a,b,d,C", Names(frm.lstList2))
        ' Number: the hidden key (OIDs 1, 2, 3, 11) sorts as a number.
        Sort(3)
        Assert.Equal("b,C,a,d", Names(frm.lstList2))
        Sort(3)
        Assert.Equal("d,a,C,b", Names(frm.lstList2))
        frm.Dispose()
    End Sub
End Class
