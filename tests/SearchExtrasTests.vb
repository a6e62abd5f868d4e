Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports InTheHand.PocketOutlook

' The Search tab of frmMain and the Extras screens: birthdays, anniversaries, files, the date and
' finance calculator, export and import, and help.
Public Class SearchExtrasTests
    ''' <summary>
    ''' Collects the item texts in display order, so a test can compare the whole list, order
    ''' included, with one array; an empty list gives an empty array.
    ''' </summary>
    Private Shared Function ListTexts(ByVal lst As ListView) As String()
        Dim a As New List(Of String)
        For Each lvi As ListViewItem In lst.Items
            a.Add(lvi.Text)
        Next
        Return a.ToArray()
    End Function

    <Fact>
    Public Sub SearchTabFindsStopsAndClears()
        ' Each test starts from Fresh, with a new database and an empty Pocket Outlook store, so
        ' no items carry over from an earlier test.
        Fresh()
        ' NewContact's last name defaults to "Test", so this person is listed as "Zeb Test" and
        ' Zoo is only the company.
        NewContact("Zeb", "Zoo")
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Zebra lunch" : ap.Start = Now : ap.End = Now.AddHours(1) : ap.Save()
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Feed zebras" : t.Save()
        ' Bob has no "zeb" in his data, so the expected three hits are Zeb, "Zebra lunch" and
        ' "Feed zebras"; "Zebra" counting as a hit shows the match ignores case.
        NewContact("Bob", "Other")
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        ' Index 3 is the Search tab; the help test below pairs the same index with mnuHelp4.
        frm.tabPane.SelectedIndex = 3
        frm.txtSearch.Text = "zeb"
        frm.btnSearch.PerformClick()
        Assert.Equal(3, frm.lstSearch.Items.Count)
        ' Once a search has ended, Search is enabled again and Stop is disabled until the next
        ' search.
        Assert.True(frm.btnSearch.Enabled)
        Assert.False(frm.mnuStop4.Enabled)
        ' Stop, taken at the first pause of a search, ends it after its first hit.
        frm.BeginInvoke(New Action(Sub() frm.mnuStop4.PerformClick()))
        ' The earlier three hits must be gone and only the contact is left, so a new search
        ' empties the list first and finds the contact before the appointment and the task.
        frm.btnSearch.PerformClick()
        Assert.Equal(New String() {"Zeb Test"}, ListTexts(frm.lstSearch))
        ' Clear empties both the hit list and the search text.
        frm.mnuClear4.PerformClick()
        Assert.Equal(0, frm.lstSearch.Items.Count)
        Assert.Equal("", frm.txtSearch.Text)
        ' The form is closed and disposed so that no main window stays open into the next test.
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub SearchHitOpensProfileOrItem()
        Fresh()
        Dim c As Contact = NewContact("Zeb", "")
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Zebra task" : t.Save()
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        frm.tabPane.SelectedIndex = 3
        frm.txtSearch.Text = "zeb"
        frm.btnSearch.PerformClick()
        ' The contact is hit 0 and the task is hit 1, and the next steps rely on that order.
        Assert.Equal(2, frm.lstSearch.Items.Count)
        Dim sTitle As String = ""
        ' The timer is armed before the handler runs, because the profile opens as a modal dialog;
        ' the timer reads its title and closes it so that Raise returns.
        WhenShown(Of frmProfile)(Sub(p) sTitle = p.Text)
        frm.lstSearch.Items(0).Selected = True
        ' Raise calls the private handler with the form itself as sender.
        Raise(frm, "lstSearch_ItemActivate")
        Assert.Equal("Person's Profile", sTitle)
        ' Opening a person's hit sets the shared selection to that contact's Oid and leaves the
        ' company flag off.
        Assert.Equal(c.Oid, lSelItemOID)
        Assert.False(bSelItemCompany)
        ' A task opens in Pocket Outlook, whose stand-in saves it as shown.
        frm.lstSearch.Items(0).Selected = False
        frm.lstSearch.Items(1).Selected = True
        Raise(frm, "lstSearch_ItemActivate")
        ' The task is read again by its Oid from the store, so this checks what was saved rather
        ' than the object the test holds.
        Assert.Equal("Zebra task", CType(pOLA.GetItemFromOid(t.Oid, ItemType.Task), Task).Subject)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub RecentBirthdaysFollowTheDayRange()
        Fresh()
        Dim c As Contact = NewContact("Later", "")
        ' Only the day and month of the birthday matter for the range, so the birth years are set
        ' far back.
        c.Birthday = Today.AddDays(10).AddYears(-40) : c.Save()
        Dim s As Contact = NewContact("Soon", "")
        s.Birthday = Today.AddDays(1).AddYears(-30) : s.Save()
        NewContact("None", "")
        Dim frm As New frmViewBirthday
        frm.Show()
        ' The default range takes tomorrow but not ten days ahead, and a contact with no birthday
        ' is never listed.
        Assert.Equal(New String() {"Soon"}, ListTexts(frm.lstContacts))
        ' With "0" only today's birthdays are listed, and there are none.
        frm.cmbDays.SelectedItem = "0"
        Assert.Equal(0, frm.lstContacts.Items.Count)
        frm.cmbDays.SelectedItem = "-"
        ' With "-" every contact that has a birthday is listed, and Later comes before Soon even
        ' though Soon's date is sooner.
        Assert.Equal(New String() {"Later", "Soon"}, ListTexts(frm.lstContacts))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub RecentAnniversariesFollowTheDayRange()
        Fresh()
        Dim a As Contact = NewContact("Today", "")
        a.Anniversary = Today.AddYears(-5) : a.Save()
        Dim b As Contact = NewContact("Week", "")
        b.Anniversary = Today.AddDays(7).AddYears(-5) : b.Save()
        Dim frm As New frmViewAnniversaries
        frm.Show()
        ' The default range takes today's anniversary but not one seven days ahead.
        Assert.Equal(New String() {"Today"}, ListTexts(frm.lstContacts))
        frm.cmbDays.SelectedItem = "-"
        Assert.Equal(2, frm.lstContacts.Items.Count)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ViewFilesEntersFolderAndOpensFile()
        Fresh()
        ' A GUID in the folder name keeps each run's files apart from the others.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "g3files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sDir, "sub"))
        File.WriteAllText(Path.Combine(sDir, "sub", "a.txt"), "x")
        ' The screen works with backslash paths, so the temporary path's slashes are turned into
        ' backslashes first.
        sCurDirectory = sDir.Replace("/", "\")
        Dim frm As New frmViewFiles
        frm.Show()
        ' Only the subfolder shows at the top, because the file lies one level down.
        Assert.Equal(New String() {"sub"}, ListTexts(frm.lstFiles))
        frm.lstFiles.Items(0).Selected = True
        Raise(frm, "lstFiles_ItemActivate")
        Assert.Equal(New String() {"a.txt"}, ListTexts(frm.lstFiles))
        frm.lstFiles.Items(0).Selected = True
        Dim sOut As String = Stdout(Sub() Raise(frm, "lstFiles_ItemActivate"))
        Assert.Equal("open " & sCurDirectory & "\sub\a.txt", sOut.Trim())
        ' Up One Level returns the list to the parent folder.
        frm.btnUpOneLevel.PerformClick()
        Assert.Equal(New String() {"sub"}, ListTexts(frm.lstFiles))
        frm.Close() : frm.Dispose()
        ' After closing, the shared current folder is the starting one again and does not keep the
        ' subfolder.
        Assert.Equal(sDir.Replace("/", "\"), sCurDirectory)
        ' The shared folder is reset and the temporary tree removed, so later tests start at the
        ' default folder.
        sCurDirectory = "\My Documents"
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub DateFinCalcCountsAndComputesInterest()
        Fresh()
        Dim frm As New frmDateFinCalc
        frm.Show()
        frm.dtpFrom.Value = #1/1/2024#
        frm.txtSum.Text = "1000"
        frm.txtIntPercent.Text = "6"
        ' A date the user picks raises the picker's Click, which recalculates.
        CType(frm.dtpTo, DateTimePicker).Value = #3/31/2024#
        ' From 1 January to 31 March 2024 is 31 + 29 + 30 = 90 days, because 2024 is a leap year.
        Assert.Equal("90", frm.lblDateCalc.Text)
        ' 15 fits 1000 × 6% × 90 / 360; a 365-day year would give about 14.79.
        Assert.Equal(Format(15.0, "Currency"), frm.lblIntCalc.Text)
        ' The total is the sum plus the interest: 1000 + 15 = 1015.
        Assert.Equal(Format(1015.0, "Currency"), frm.lblTotalCalc.Text)
        ' Changing the unit recounts the same span: 13 weeks although 90 days hold only 12 whole
        ' weeks, 2 months, and 0 quarters and years because both dates fall in the first quarter
        ' of 2024.
        For Each p As String() In New String()() {New String() {"weeks", "13"}, New String() {"months", "2"}, New String() {"quarters", "0"}, New String() {"years", "0"}}
            frm.cmbIn.SelectedItem = p(0)
            Assert.Equal(p(1), frm.lblDateCalc.Text)
        Next
        ' Clear resets the count to "0" and empties the input fields.
        frm.mnuClear.PerformClick()
        Assert.Equal("0", frm.lblDateCalc.Text)
        Assert.Equal("", frm.txtSum.Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ExportThenImportRestoresTheData()
        Fresh()
        ' The "&" here and the "<" in the job title must be escaped in the XML, and later asserts
        ' check that both come back unchanged.
        Dim c As Contact = NewContact("Ann", "Smith & Sons")
        ' The "Name = value" line in the body holds custom data; after import it is read back
        ' apart from the free note text.
        c.JobTitle = "R<D lead" : c.Body = "Likes tea" & vbCrLf & "Shoe Size = 38" & vbCrLf : c.Save()
        ' A contact with no first or last name, filed under its company name, stands for the
        ' company itself.
        Dim co As Contact = NewContact("", "Smith & Sons", "")
        co.FileAs = co.CompanyName : co.BusinessTelephoneNumber = "555-0100" : co.Save()
        Dim cB As Contact = NewContact("Bob", "Smith & Sons")
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Meet" : ap.Start = #5/6/2024 10:00:00 AM# : ap.End = #5/6/2024 11:00:00 AM# : ap.Save()
        Dim apB As Appointment = pOLA.CreateAppointment
        apB.Subject = "Lunch" : apB.Start = #5/7/2024 12:00:00 PM# : apB.End = #5/7/2024 1:00:00 PM# : apB.Save()
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Call back" : t.RecurrencePattern.RecurrenceType = RecurrenceType.Daily : t.RecurrencePattern.Occurrences = 5 : t.Save()
        ' The links and notes are written directly with fixed ids, so each table has known rows
        ' for the import to rebuild.
        AdoUpdate("INSERT INTO CONTACT_PROFILES (CP_ID, CP_CONTACT_ID, CP_NAME, CP_VALUE, CP_TYPE) VALUES (1, " & c.Oid & ", 'Shoe Size', '38', 3)")
        AdoUpdate("INSERT INTO APPOINTS_CONTACTS (AC_ID, AC_APPOINT_ID, AC_CONTACT_ID, AC_ROLE, AC_NOTE) VALUES (1, " & ap.Oid & ", " & c.Oid & ", 2, 'host')")
        AdoUpdate("INSERT INTO APPOINTS_CONTACTS (AC_ID, AC_APPOINT_ID, AC_CONTACT_ID) VALUES (2, " & apB.Oid & ", " & c.Oid & ")")
        AdoUpdate("INSERT INTO TASKS_CONTACTS (TC_ID, TC_TASK_ID, TC_CONTACT_ID) VALUES (1, " & t.Oid & ", " & c.Oid & ")")
        AdoUpdate("INSERT INTO CONTACTS_CONTACTS (CC_ID, CC_CONTACT_ID, CC_CONTACT2_ID) VALUES (1, " & c.Oid & ", " & co.Oid & ")")
        AdoUpdate("INSERT INTO CONTACTS_CONTACTS (CC_ID, CC_CONTACT_ID, CC_CONTACT2_ID) VALUES (2, " & c.Oid & ", " & cB.Oid & ")")
        AdoUpdate("INSERT INTO CONTACT_NOTES (CN_ID, CN_CONTACT_ID, CN_SUBJECT, CN_NOTE) VALUES (1, " & c.Oid & ", 'Met', 'at the fair')")
        AdoUpdate("INSERT INTO CONTACT_NOTES (CN_ID, CN_CONTACT_ID, CN_SUBJECT, CN_NOTE) VALUES (2, " & c.Oid & ", 'Beta note', 'later')")
        AdoUpdate("INSERT INTO APPOINT_NOTES (AN_ID, AN_APPOINT_ID, AN_SUBJECT, AN_NOTE) VALUES (1, " & ap.Oid & ", 'Agenda', 'slides')")
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "g3-" & Guid.NewGuid().ToString("N") & ".xml")
        ' A load of the written file at the end of Export fails the test if the export breaks the
        ' XML.
        Export(sFile, True)

        ' Tasks unticked, and the appointments' own links: neither comes in.
        Fresh()
        ImportAllBimData(sFile, True, True, True, False, False, True, New ProgressBar, New Label)
        ' A new application object reads the store again, so the counts show what the import
        ' saved.
        pOLA = New OutlookApplication(Nothing)
        Assert.Equal(0, pOLA.Tasks.Items.Count)
        Assert.Equal(0, CInt(AdoGetFirstField("SELECT COUNT(*) FROM TASKS_CONTACTS")))
        Assert.Equal(0, CInt(AdoGetFirstField("SELECT COUNT(*) FROM APPOINT_NOTES")))
        ' Ticked, the same file adds them and nothing twice.
        ImportAllBimData(sFile, True, True, True, True, True, True, New ProgressBar, New Label)
        pOLA = New OutlookApplication(Nothing)
        ' Three contacts, not six, shows that the second import matched the people and the company
        ' it had already brought in.
        Assert.Equal(3, pOLA.Contacts.Items.Count)
        Dim c2 As Contact = pOLA.Contacts.Items(0)
        ' The company is found again by its name, as the tree finds it.
        Assert.Equal("555-0100", CType(pOLA.GetItemFromOid(GetCompanyID("Smith & Sons"), ItemType.Contact), Contact).BusinessTelephoneNumber)
        Assert.Equal("Smith & Sons", c2.CompanyName)
        Assert.Equal("R<D lead", c2.JobTitle)
        Assert.Equal(2, CInt(AdoGetFirstField("SELECT COUNT(*) FROM APPOINTS_CONTACTS WHERE AC_CONTACT_ID=" & c2.Oid)))
        Assert.Equal(2, CInt(AdoGetFirstField("SELECT COUNT(*) FROM CONTACT_NOTES WHERE CN_CONTACT_ID=" & c2.Oid)))
        Assert.Equal(2, CInt(AdoGetFirstField("SELECT COUNT(*) FROM CONTACTS_CONTACTS WHERE CC_CONTACT_ID=" & c2.Oid)))
        ' There is now one row of each, added by the second import, because the first import left
        ' both out.
        Assert.Equal(1, CInt(AdoGetFirstField("SELECT COUNT(*) FROM TASKS_CONTACTS")))
        Assert.Equal(1, CInt(AdoGetFirstField("SELECT COUNT(*) FROM APPOINT_NOTES")))
        Assert.Equal("38", GetBodyCustomData(c2)("Shoe Size"))
        Assert.Equal("Likes tea", GetBodyNote(c2).Trim())
        ' The links below are checked against the new Oids of the imported appointment and
        ' contact, so the import has to map the old ids to them.
        Dim ap2 As Appointment = pOLA.Calendar.Items(0)
        Assert.Equal("Meet", ap2.Subject)
        Assert.Equal(#5/6/2024 10:00:00 AM#, ap2.Start)
        Assert.Equal("Call back", CType(pOLA.Tasks.Items(0), Task).Subject)
        Assert.Equal(5, CType(pOLA.Tasks.Items(0), Task).RecurrencePattern.Occurrences)
        Assert.Equal(3, CInt(AdoGetFirstField("SELECT CP_TYPE FROM CONTACT_PROFILES WHERE CP_NAME='Shoe Size' AND CP_CONTACT_ID=" & c2.Oid)))
        Assert.Equal("host", AdoGetFirstField("SELECT AC_NOTE FROM APPOINTS_CONTACTS WHERE AC_ROLE=2 AND AC_CONTACT_ID=" & c2.Oid & " AND AC_APPOINT_ID=" & ap2.Oid))
        Assert.Equal("at the fair", AdoGetFirstField("SELECT CN_NOTE FROM CONTACT_NOTES WHERE CN_SUBJECT='Met' AND CN_CONTACT_ID=" & c2.Oid))

        ' Without appointments the tasks section follows the last contact's links, and is read as a
        ' section, not as that contact's task links.
        Export(sFile, False)
        Fresh()
        ImportAllBimData(sFile, True, True, True, True, True, True, New ProgressBar, New Label)
        ' One task shows that the tasks section came in, even though it directly follows the last
        ' contact's links.
        Assert.Equal(1, New OutlookApplication(Nothing).Tasks.Items.Count)

        ' An unknown section and empty ones (no count, count 0) are passed over, and the section
        ' after them still comes in. The import runs aside, so that a hang fails the test; an empty
        ' element name then ends its loop (an abort would reach its error box).
        File.WriteAllText(sFile, "<root><extra a=""1""><x/></extra><contacts/><appointments count=""0""></appointments>" & _
                          "<tasks count=""0""/><tasks count=""1""><task subject=""After""/></tasks></root>")
        Fresh()
        Dim thImport As New Threading.Thread(Sub() ImportAllBimData(sFile, True, True, True, True, True, True, New ProgressBar, New Label))
        thImport.IsBackground = True : thImport.Start()
        Dim bEnded As Boolean = thImport.Join(30000)
        ' If the import hangs, clearing the element name lets the thread end before the test
        ' fails, so it does not keep running into later tests.
        If Not bEnded Then GetType(frmMain).Assembly.GetType("SolviRa.modImport").GetField("sElemName", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, "") : thImport.Join()
        Assert.True(bEnded, "The import hangs")
        Assert.Equal("After", CType(New OutlookApplication(Nothing).Tasks.Items(0), Task).Subject)
        File.Delete(sFile)
    End Sub

    ' Writes the file as ExportAllBimData does (it ends in a message box, which a test must not
    ' reach): contacts, appointments when asked, and tasks, with their links, inside the root.
    Private Shared Sub Export(ByVal sFile As String, ByVal bApps As Boolean)
        Dim m As Type = GetType(frmMain).Assembly.GetType("SolviRa.modExport")
        For Each sFlag As String In {"bContacts", "bApps", "bTasks"}
            ' The flag is True for contacts and tasks and takes the bApps value for appointments.
            m.GetField(sFlag, BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, bApps Or sFlag <> "bApps")
        Next
        Using sout As New StreamWriter(sFile, False, Text.Encoding.UTF8)
            ' The root names all three sections even when appointments are left out, as the
            ' tasks-only import above expects.
            sout.WriteLine("<root contacts=""t"" appointments=""t"" tasks=""t"">")
            For Each sPart As String In {"ExportContactsData", "ExportAppointsData", "ExportTasksData"}
                ' Each part gets the open writer, a progress bar and a label that are never shown,
                ' and True.
                If bApps Or sPart <> "ExportAppointsData" Then m.GetMethod(sPart, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {sout, New ProgressBar, New Label, True})
            Next
            sout.WriteLine("</root>")
        End Using
        ' The load throws if the file is not well-formed XML, so a bad escape fails at export
        ' rather than at import.
        Call New Xml.XmlDocument().Load(sFile)
    End Sub

    <Fact>
    Public Sub HelpOpensAnExistingPageForEachScreen()
        Fresh()
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        Dim sOut As String = Stdout(Sub()
                                        ' Entry i is clicked while tab i is selected.
                                        Dim menus As MenuItem() = {frm.mnuHelp1, frm.mnuHelp2, frm.mnuHelp2, frm.mnuHelp4}
                                        For i As Integer = 0 To 3
                                            frm.tabPane.SelectedIndex = i
                                            menus(i).PerformClick()
                                        Next
                                        ' The Extras forms are only created, not shown, since
                                        ' their help menus work without showing them.
                                        Dim b As New frmViewBirthday : b.mnuHelp.PerformClick() : b.Dispose()
                                        Dim d As New frmDateFinCalc : d.mnuHelp.PerformClick() : d.Dispose()
                                        Dim v As New frmViewFiles : v.mnuHelp.PerformClick() : v.Dispose()
                                    End Sub)
        frm.Close() : frm.Dispose()
        Dim lines As String() = sOut.Trim().Split(New Char() {ControlChars.Lf})
        ' Seven lines: one for each of the four tabs and one for each of the three Extras forms.
        Assert.Equal(7, lines.Length)
        For Each s As String In lines
            Assert.StartsWith("open ", s)
            ' The printed path uses backslashes, so it is turned back into slashes to check that
            ' the page exists on disk.
            Assert.True(File.Exists(s.Substring(5).Replace("\", "/")), s)
        Next
        Assert.EndsWith("\Smarty4.html", lines(3))
        Assert.EndsWith("\DateFinCalculator.html", lines(5))
    End Sub
End Class
