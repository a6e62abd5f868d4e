Imports InTheHand.PocketOutlook

' The satellite screens a contact's profile opens (jobs 45-52), set up as frmProfile.5 sets them
' for the selected contact lSelItemOID.
Public Class SatelliteTests
    Private Shared Function RowCount(ByVal sSQL As String) As Integer
        Return CInt(AdoGetRowCount(sSQL))
    End Function

    <Fact>
    Public Sub AppointmentsAreLinkedChosenAndNewWithRoleStatusAndNotes()
        Fresh()
        lSelItemOID = NewContact("Ann", "", "Lee").Oid
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Review" : ap.Start = #3/1/2024 10:00:00 AM# : ap.End = #3/1/2024 11:00:00 AM# : ap.Save()
        Dim frm As New frmViewAppoints
        frm.ResetInited()
        frm.sAppointSQL = "SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID
        frm.sAppointTable = "APPOINTS_CONTACTS" : frm.sAppointFldID = "AC_APPOINT_ID" : frm.sAppointFldPK = "AC_ID"
        frm.sAppointFldRole = "AC_ROLE" : frm.sAppointFldStatus = "AC_STATUS" : frm.sAppointFldParent = "AC_CONTACT_ID"
        frm.lAppointValParent = lSelItemOID
        ' No links yet: Load opens the chooser at once; the pick is passed back in iChosenID.
        WhenShown(Of frmChooseAppoints)(Sub(f) f.lstContacts.Items(0).Selected = True, Function(f) f.mnuRefresh.Enabled)
        frm.Show()
        Assert.Equal(ap.Oid, iChosenID)
        Assert.Equal(1, RowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID & " AND AC_APPOINT_ID=" & ap.Oid & " AND AC_ROLE=1 AND AC_STATUS=1"))
        Assert.Equal(1, frm.lstListAppoints.Items.Count)
        ' Select it, set role Chairman and status Accepted; selecting another item saves them.
        frm.lstListAppoints.Items(0).Selected = True
        Assert.Equal("Review", frm.lstListAppoints.Items(0).Text)
        frm.cmbRole.SelectedIndex = 3
        frm.cmbStatus.SelectedIndex = 1
        ' New: a new appointment (Display saves it) linked with role and status 1.
        frm.mnuNew.PerformClick()
        Assert.Equal(2, pOLA.Calendar.Items.Count)
        Assert.Equal(2, frm.lstListAppoints.Items.Count)
        Assert.Equal(1, RowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_APPOINT_ID=" & ap.Oid & " AND AC_ROLE=4 AND AC_STATUS=2"))
        Assert.Equal(2, RowCount("SELECT * FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & lSelItemOID))
        ' Sub-link: the notes of the selected appointment; the screen opens with a new note.
        SetListViewSelection(frm.lstListAppoints, CStr(ap.Oid))
        WhenShown(Of frmViewNotes)(Sub(f) f.txtSubject.Text = "Agenda")
        frm.mnuNotes.PerformClick()
        Assert.Equal("Notes: 1", frm.mnuNotes.Text)
        Assert.Equal(1, RowCount("SELECT * FROM APPOINT_NOTES WHERE AN_APPOINT_ID=" & ap.Oid & " AND AN_SUBJECT='Agenda'"))
        frm.Close()
        frm.Dispose()
    End Sub

    ' Picks the chooser row whose text is sText (iChosenID then holds its Oid).
    Private Shared Sub Pick(ByVal lst As ListView, ByVal sText As String)
        For Each lvi As ListViewItem In lst.Items
            If lvi.Text = sText Then lvi.Selected = True
        Next
    End Sub

    <Fact>
    Public Sub TasksAreLinkedOnceWithStatusAndCalls()
        Fresh()
        lSelItemOID = NewContact("Bob", "", "Lee").Oid
        Dim t1 As Task = pOLA.CreateTask : t1.Subject = "Send offer" : t1.Save()
        Dim t2 As Task = pOLA.CreateTask : t2.Subject = "Call back" : t2.Save()
        Dim frm As New frmViewTasks
        frm.ResetInited()
        frm.sTaskSQL = "SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID
        frm.sTaskTable = "TASKS_CONTACTS" : frm.sTaskFldID = "TC_TASK_ID" : frm.sTaskFldPK = "TC_ID"
        frm.sTaskFldRole = "TC_ROLE" : frm.sTaskFldStatus = "TC_STATUS" : frm.sTaskFldParent = "TC_CONTACT_ID"
        frm.lTaskValParent = lSelItemOID
        WhenShown(Of frmChooseTasks)(Sub(f) Pick(f.lstContacts, "Call back"), Function(f) f.mnuRefresh.Enabled)
        frm.Show()
        Assert.Equal(t2.Oid, iChosenID)
        ' Adding the same task again links nothing more.
        WhenShown(Of frmChooseTasks)(Sub(f) Pick(f.lstContacts, "Call back"), Function(f) f.mnuRefresh.Enabled)
        frm.mnuAdd.PerformClick()
        Assert.Equal(1, RowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID))
        Assert.Equal(1, frm.lstListAppoints.Items.Count)
        frm.lstListAppoints.Items(0).Selected = True
        frm.cmbRole.SelectedIndex = 2
        frm.cmbStatus.SelectedIndex = 4
        ' Sub-link: the calls of the selected task; the screen opens with a new open call.
        WhenShown(Of frmViewCalls)(Sub(f) f.txtNote.Text = "Said yes")
        frm.mnuCalls.PerformClick()
        Assert.Equal("Calls: 1", frm.mnuCalls.Text)
        Assert.Equal(1, RowCount("SELECT * FROM TASK_CALLS WHERE TC_TASK_ID=" & t2.Oid & " AND TC_DETAILS='Said yes' AND TC_OPEN=1"))
        Assert.Equal(1, RowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_TASK_ID=" & t2.Oid & " AND TC_ROLE=3 AND TC_STATUS=5"))
        frm.mnuNew.PerformClick()
        Assert.Equal(3, pOLA.Tasks.Items.Count)
        Assert.Equal(2, RowCount("SELECT * FROM TASKS_CONTACTS WHERE TC_CONTACT_ID=" & lSelItemOID))
        Assert.Equal(2, frm.lstListAppoints.Items.Count)
        frm.Close()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub ContactsAreLinkedWithNoteAndNewOpensItsProfile()
        Fresh()
        lSelItemOID = NewContact("Ann", "", "Lee").Oid
        Dim lDee As Integer = NewContact("Dee", "Acme", "Lee").Oid
        NewContact("Cy", "", "Lee")
        Dim frm As New frmViewContacts
        frm.ResetInited()
        frm.sContactSQL = "SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID
        frm.sContactTable = "CONTACTS_CONTACTS" : frm.sContactFldID = "CC_CONTACT2_ID" : frm.sContactFldPK = "CC_ID"
        frm.sContactFldNote = "CC_NOTE" : frm.sContactFldParent = "CC_CONTACT_ID" : frm.lContactValParent = lSelItemOID
        WhenShown(Of frmChooseContacts)(Sub(f) Pick(f.lstContacts, "Dee"), Function(f) f.mnuRefresh.Enabled)
        frm.Show()
        Assert.Equal(lDee, iChosenID)
        Assert.Equal(1, frm.lstList.Items.Count)
        frm.lstList.Items(0).Selected = True
        frm.txtNote.Text = "Met at fair"
        ' New: a "Noname" contact linked and opened in its profile; the note is saved first.
        Dim lOpened As Integer
        WhenShown(Of frmProfile)(Sub(f) lOpened = lSelItemOID)
        frm.mnuNew.PerformClick()
        Assert.Equal(lSelItemOID, frm.lContactValParent)
        Assert.Equal(1, RowCount("SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT2_ID=" & lDee & " AND CC_NOTE='Met at fair'"))
        Assert.Equal(2, RowCount("SELECT * FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & lSelItemOID))
        Dim oNew As Contact = pOLA.GetItemFromOid(lOpened, ItemType.Contact)
        Assert.Equal("Noname", oNew.FirstName)
        Assert.Equal(2, frm.lstList.Items.Count)
        frm.Close()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub EmployeesJoinTheCompanyByChooserAndNew()
        Fresh()
        lSelItemOID = CreateCompanyAsNeeded("Acme")
        Dim oCo As Contact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
        oCo.Categories = "Business" : oCo.Save()
        Dim lEve As Integer = NewContact("Eve", "", "Lee").Oid
        Dim frm As New frmViewEmployees
        frm.ResetInited()
        ' No employees yet: the chooser opens at once; the pick joins the company and its categories.
        WhenShown(Of frmChooseContacts)(Sub(f) Pick(f.lstContacts, "Eve"), Function(f) f.mnuRefresh.Enabled)
        frm.Show()
        Dim oEve As Contact = pOLA.GetItemFromOid(lEve, ItemType.Contact)
        Assert.Equal("Acme", oEve.CompanyName)
        Assert.Equal("Business", oEve.Categories)
        Assert.Equal(1, frm.lstList.Items.Count)
        ' New: a "Noname" employee of Acme, opened in its profile; then lSelItemOID is the company again.
        Dim lOpened As Integer
        WhenShown(Of frmProfile)(Sub(f) lOpened = lSelItemOID)
        frm.mnuNew.PerformClick()
        Assert.Equal(oCo.Oid, lSelItemOID)
        Dim oNew As Contact = pOLA.GetItemFromOid(lOpened, ItemType.Contact)
        Assert.Equal("Noname", oNew.FirstName)
        Assert.Equal("Acme", oNew.CompanyName)
        Assert.Equal(2, CInt(GetEmployeesCount("Acme")))
        Assert.Equal(2, frm.lstList.Items.Count)
        frm.Close()
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub NotesAndCallsAreNewEditedAndTurnedIntoFileNotes()
        Fresh()
        IO.Directory.CreateDirectory("/My Documents/SolviRa")
        lSelItemOID = NewContact("Ann", "", "Lee").Oid
        Dim frm As New frmViewNotes
        frm.ResetInited()
        frm.sNoteSQL = "SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID
        frm.sNoteTable = "CONTACT_NOTES" : frm.sNoteFldID = "CN_ID" : frm.sNoteFldSubject = "CN_SUBJECT"
        frm.sNoteFldDate = "CN_DATE" : frm.sNoteFldNote = "CN_NOTE" : frm.sNoteFldFile = "CN_FILE"
        frm.sNoteFldParent = "CN_CONTACT_ID" : frm.lNoteValParent = lSelItemOID
        ' No notes yet: Load makes one; an edit is saved when the next note is made.
        frm.Show()
        Assert.Equal(1, frm.lstListNotes.Items.Count)
        frm.txtSubject.Text = "Visit"
        frm.txtNote.Text = "Bring samples"
        frm.mnuNew.PerformClick()
        Assert.Equal(1, RowCount("SELECT * FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & lSelItemOID & " AND CN_SUBJECT='Visit' AND CN_NOTE='Bring samples' AND CN_FILE IS NULL"))
        Assert.Equal(2, frm.lstListNotes.Items.Count)
        ' The new note becomes a file note (.pwi) that the shell opens.
        frm.txtSubject.Text = "Long"
        frm.mnuListViewDoc.PerformClick()
        Dim sFile As String = CStr(AdoGetFirstField("SELECT CN_FILE FROM CONTACT_NOTES WHERE CN_SUBJECT='Long'"))
        Assert.EndsWith(".pwi", sFile)
        Assert.True(IO.File.Exists(sFile))
        frm.Close()
        frm.Dispose()

        Dim frmC As New frmViewCalls
        frmC.ResetInited()
        frmC.sCallSQL = "SELECT * FROM CONTACT_CALLS WHERE CC_CONTACT_ID=" & lSelItemOID
        frmC.sCallTable = "CONTACT_CALLS" : frmC.sCallFldID = "CC_ID" : frmC.sCallFldSubject = "CC_SUBJECT"
        frmC.sCallFldDate = "CC_DATE" : frmC.sCallFldNote = "CC_DETAILS" : frmC.sCallFldFile = "CC_FILE"
        frmC.sCallFldOpen = "CC_OPEN" : frmC.sCallFldParent = "CC_CONTACT_ID" : frmC.lCallValParent = lSelItemOID
        frmC.Show()
        frmC.txtSubject.Text = "Order"
        frmC.mnuListViewDoc.PerformClick()
        Assert.Equal("Yes", frmC.lstListNotes.Items(0).SubItems(2).Text)
        Assert.Equal(1, RowCount("SELECT * FROM CONTACT_CALLS WHERE CC_SUBJECT='Order' AND CC_OPEN=1 AND CC_FILE LIKE '%.pwi'"))
        frmC.Close()
        frmC.Dispose()
    End Sub

    ' A folder with a.txt and sub\b.txt, as the device path (backslashes) the program uses.
    Private Shared Function NewDocsFolder() As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "solvira-docs-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(sDir, "sub"))
        IO.File.WriteAllText(IO.Path.Combine(sDir, "a.txt"), "a")
        IO.File.WriteAllText(IO.Path.Combine(sDir, "sub", "b.txt"), "b")
        Return sDir.Replace("/"c, "\"c)
    End Function

    ' Taps the chooser row named sText (the list activates on one click).
    Private Shared Sub Tap(ByVal f As frmChooseFile, ByVal sText As String)
        Pick(f.lstFiles, sText)
        GetType(frmChooseFile).GetMethod("lstFiles_ItemActivate", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {f.lstFiles, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub FileChooserBrowsesUpAndIntoFoldersAndPicksAFile()
        Fresh()
        Dim sDir As String = NewDocsFolder()
        sCurDirectory = sDir & "\sub"
        Dim f As New frmChooseFile
        f.Show()
        Assert.Equal(1, f.lstFiles.Items.Count)
        Assert.Equal(sDir & "\sub", f.cmbPath.Text)
        f.btnUpOneLevel.PerformClick()
        Assert.Equal(sDir, f.cmbPath.Text)
        Assert.Equal(2, f.lstFiles.Items.Count)
        Tap(f, "sub")
        Assert.Equal("b.txt", f.lstFiles.Items(0).Text)
        ' A file closes the chooser and is passed back in sChosenText; the folder is kept.
        Tap(f, "b.txt")
        Assert.False(f.Visible)
        Assert.Equal(1, iChosenID)
        Assert.Equal(sDir & "\sub\b.txt", sChosenText)
        Assert.Equal(sDir & "\sub", sCurDirectory)
        f.Dispose()
        ' A row only selected, as a tap that stops a listing leaves it, is no pick.
        f = New frmChooseFile
        f.Show()
        Pick(f.lstFiles, "b.txt")
        f.Close()
        Assert.Equal(0, iChosenID)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub DocumentsAreAddedDescribedViewedChangedAndDroppedWhenEmptied()
        Fresh()
        Dim sDir As String = NewDocsFolder()
        sCurDirectory = sDir
        lSelItemOID = NewContact("Ann", "", "Lee").Oid
        Dim sSQL As String = "SELECT * FROM CONTACT_DOCS WHERE CD_CONTACT_ID=" & lSelItemOID
        Dim frm As New frmViewDocs
        frm.ResetInited()
        frm.sDocSQL = sSQL
        frm.sDocTable = "CONTACT_DOCS" : frm.sDocFldID = "CD_ID" : frm.sDocFldURL = "CD_URL" : frm.sDocFldDate = "CD_DATE"
        frm.sDocFldDesc = "CD_DESC" : frm.sDocFldParent = "CD_CONTACT_ID" : frm.lDocValParent = lSelItemOID
        ' No documents yet: Load opens the file chooser at once.
        WhenShown(Of frmChooseFile)(Sub(f) Tap(f, "a.txt"), Function(f) f.mnuRefresh.Enabled)
        frm.Show()
        Assert.Equal(sDir & "\a.txt", CStr(AdoGetFirstField("SELECT CD_URL FROM CONTACT_DOCS")))
        frm.lstDocs.Items(0).Selected = True
        frm.txtDesc.Text = "Price list"
        frm.mnuView.PerformClick()
        Assert.Equal("Price list", CStr(AdoGetFirstField("SELECT CD_DESC FROM CONTACT_DOCS")))
        ' Change: browse to another file; Add of a file already listed adds nothing.
        WhenShown(Of frmChooseFile)(Sub(f)
                                        Tap(f, "sub")
                                        Tap(f, "b.txt")
                                    End Sub, Function(f) f.mnuRefresh.Enabled)
        frm.btnBrowse.PerformClick()
        Assert.Equal(sDir & "\sub\b.txt", frm.lstDocs.Items(0).Text)
        WhenShown(Of frmChooseFile)(Sub(f) Tap(f, "b.txt"), Function(f) f.mnuRefresh.Enabled)
        frm.mnuAdd.PerformClick()
        Assert.Equal(1, RowCount(sSQL))
        Assert.Equal(sDir & "\sub\b.txt", CStr(AdoGetFirstField("SELECT CD_URL FROM CONTACT_DOCS")))
        ' A document whose URL is emptied is dropped when saved.
        frm.txtURL.Text = ""
        frm.Close()
        Assert.Equal(0, RowCount(sSQL))
        frm.Dispose()
    End Sub

    ' New (InputBox), delete (confirm) and a duplicate name (message) can't be answered here;
    ' groups are made as New makes them.
    <Fact>
    Public Sub GroupsOfTheCategoryAreListedAndRenamed()
        Fresh()
        sCurCategory = "Clients"
        AdoUpdate("INSERT INTO PERSONAL_GROUPS (PG_ID, PG_CATEGORY, PG_NAME) VALUES (1, 'Clients', 'Golf')")
        AdoUpdate("INSERT INTO PERSONAL_GROUPS (PG_ID, PG_CATEGORY, PG_NAME) VALUES (2, 'Clients', 'Board')")
        AdoUpdate("INSERT INTO PERSONAL_GROUPS (PG_ID, PG_CATEGORY, PG_NAME) VALUES (3, 'Family', 'Cousins')")
        Dim frm As New frmEditGroups(False)
        frm.Show()
        Assert.Equal("Clients Groups:", frm.lblGroups.Text)
        Assert.Equal(New String() {"Board", "Golf"}, frm.lstGroups.Items.Cast(Of MyList).Select(Function(m) m.Name).ToArray())
        Assert.Equal("Board", frm.txtGroupName.Text)
        ' A rename is saved when another group is selected; an emptied name is not saved.
        frm.txtGroupName.Text = "Board's"
        frm.lstGroups.SelectedIndex = 1
        Assert.Equal("Golf", frm.txtGroupName.Text)
        Assert.Equal("Board""s", CStr(AdoGetFirstField("SELECT PG_NAME FROM PERSONAL_GROUPS WHERE PG_ID=2")))
        Assert.Equal("Board""s", frm.lstGroups.Items(0).ToString())
        frm.txtGroupName.Text = ""
        frm.Close()
        Assert.Equal("Golf", CStr(AdoGetFirstField("SELECT PG_NAME FROM PERSONAL_GROUPS WHERE PG_ID=1")))
        frm.Dispose()
        sCurCategory = ""
    End Sub

    ' Removing a template or a feature asks first (untestable here).
    <Fact>
    Public Sub TemplatesAreNewRenamedDescribedWithFeaturesAddedAndEdited()
        Fresh()
        sCurTemplate = "Common Personal Profile"
        Dim frm As New frmEditTemplate
        frm.Show()
        Assert.Equal("Common Personal Profile", frm.txtName.Text)
        frm.mnuTemplateAdd.PerformClick()
        Assert.Equal("Noname", frm.txtName.Text)
        Dim lID As Integer = CType(frm.cmbTemplate.SelectedItem, MyList).ItemData
        frm.txtName.Text = "Partners"
        frm.txtDesc.Text = "Business partners"
        ' New feature: a "Noname" text feature opened in frmEditFeature, which saves it on close.
        WhenShown(Of frmEditFeature)(Sub(f)
                                                           Assert.Equal("Noname", f.txtName.Text)
                                                           f.txtName.Text = "Since"
                                                           f.cmbType.SelectedIndex = 5
                                                           f.cmbFormat.SelectedIndex = 2
                                                           f.optImpHigh.Checked = True
                                                       End Sub)
        frm.mnuFeatureAdd.PerformClick()
        Assert.Equal(1, frm.lstProfile.Items.Count)
        Assert.Equal("Since", frm.lstProfile.Items(0).Text)
        frm.lstProfile.Items(0).Selected = True
        WhenShown(Of frmEditFeature)(Sub(f) f.txtDesc.Text = "First contract")
        frm.mnuFeatureEdit.PerformClick()
        Assert.Equal(1, RowCount("SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_TEMPLATE_ID=" & lID & " AND CTD_NAME='Since' AND CTD_TYPE=7 AND CTD_FORMAT=2 AND CTD_IMPORTANCE=2 AND CTD_DESC='First contract'"))
        frm.Close()
        Assert.Equal(1, RowCount("SELECT * FROM CONTACT_TEMPLATES WHERE CT_ID=" & lID & " AND CT_NAME='Partners' AND CT_DESC='Business partners'"))
        frm.Dispose()
        ' With no template left, the first one can still be made.
        AdoUpdate("DELETE FROM CONTACT_TEMPLATES")
        frm = New frmEditTemplate
        frm.Show()
        frm.mnuTemplateAdd.PerformClick()
        Assert.Equal("Noname", frm.txtName.Text)
        frm.Close()
        frm.Dispose()
    End Sub
End Class
