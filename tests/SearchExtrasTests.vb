Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports InTheHand.PocketOutlook

' The Search tab of frmMain and the Extras screens: birthdays, anniversaries, files, the date and
' finance calculator, export and import, and help.
Public Class SearchExtrasTests
    <DllImport("libc")> Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", EntryPoint:="open")> Private Shared Function openfd(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function

    ' Runs act with file descriptor 1 sent to a file and returns what was written there: the coredll
    ' stand-in prints "verb file" for each document the program opens.
    Private Shared Function Stdout(ByVal act As Action) As String
        Dim sFile As String = Path.GetTempFileName()
        Dim fd As Integer = openfd(sFile, &H241, &O644) ' O_WRONLY | O_CREAT | O_TRUNC
        Dim saved As Integer = dup(1)
        dup2(fd, 1)
        Try
            act()
        Finally
            dup2(saved, 1) : close(saved) : close(fd)
        End Try
        Return File.ReadAllText(sFile)
    End Function

    Private Shared Sub Raise(ByVal frm As Object, ByVal sHandler As String)
        frm.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {frm, EventArgs.Empty})
    End Sub

    Private Shared Function Field(ByVal o As Object, ByVal sName As String) As Object
        Return GetType(FileDialog).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ' Answers a file dialog once it shows: types sPath as the file name and presses Save / Open.
    Private Shared Sub WhenAsked(ByVal dlg As FileDialog, ByVal sPath As String)
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Dim f As Form = Field(dlg, "form")
                                 If f Is Nothing OrElse Not f.Visible Then Return
                                 tmr.Stop() : tmr.Dispose()
                                 CType(Field(dlg, "fileNameComboBox"), ComboBox).Text = sPath
                                 CType(Field(dlg, "openSaveButton"), Button).PerformClick()
                             End Sub
        tmr.Start()
    End Sub

    ' Closes the message box the export shows when it has written the file, keeping its text.
    Private Shared Sub WhenMessage(ByVal act As Action(Of String))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                         tmr.Stop() : tmr.Dispose()
                                         act(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                         f.Close()
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    ' As TestEnv.WhenShown, but waits until the form's Load has run its lists: a close while one
    ' runs is taken as a request to stop it and cancelled.
    Private Shared Sub WhenIdle(Of T As Form)(ByVal act As Action(Of T))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For i As Integer = 1 To ciProcSearchList
                                     If IsProcessRunning(i) Then Return
                                 Next
                                 For Each f As Form In Application.OpenForms
                                     If TypeOf f Is T AndAlso f.Visible Then
                                         tmr.Stop() : tmr.Dispose()
                                         act(CType(f, T))
                                         f.Close()
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    Private Shared Function NewContact(ByVal sFirst As String, ByVal sCompany As String) As Contact
        Dim c As Contact = pOLA.CreateContact
        c.FirstName = sFirst : c.LastName = "Test" : c.CompanyName = sCompany
        c.Save()
        Return c
    End Function

    Private Shared Function ListTexts(ByVal lst As ListView) As String()
        Dim a As New List(Of String)
        For Each lvi As ListViewItem In lst.Items
            a.Add(lvi.Text)
        Next
        Return a.ToArray()
    End Function

    <Fact>
    Public Sub SearchTabFindsStopsAndClears()
        Fresh()
        NewContact("Zeb", "Zoo")
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Zebra lunch" : ap.Start = Now : ap.End = Now.AddHours(1) : ap.Save()
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Feed zebras" : t.Save()
        NewContact("Bob", "Other")
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        frm.tabPane.SelectedIndex = 3
        frm.txtSearch.Text = "zeb"
        frm.btnSearch.PerformClick()
        Assert.Equal(3, frm.lstSearch.Items.Count)
        Assert.True(frm.btnSearch.Enabled)
        Assert.False(frm.mnuStop4.Enabled)
        ' Stop, taken at the first pause of a search, ends it after its first hit.
        frm.BeginInvoke(New Action(Sub() frm.mnuStop4.PerformClick()))
        frm.btnSearch.PerformClick()
        Assert.Equal(New String() {"Zeb Test"}, ListTexts(frm.lstSearch))
        frm.mnuClear4.PerformClick()
        Assert.Equal(0, frm.lstSearch.Items.Count)
        Assert.Equal("", frm.txtSearch.Text)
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
        Assert.Equal(2, frm.lstSearch.Items.Count)
        Dim sTitle As String = ""
        WhenIdle(Of frmProfile)(Sub(p) sTitle = p.Text)
        frm.lstSearch.Items(0).Selected = True
        Raise(frm, "lstSearch_ItemActivate")
        Assert.Equal("Person's Profile", sTitle)
        Assert.Equal(c.Oid, lSelItemOID)
        Assert.False(bSelItemCompany)
        ' A task opens in Pocket Outlook, whose stand-in saves it as shown.
        frm.lstSearch.Items(0).Selected = False
        frm.lstSearch.Items(1).Selected = True
        Raise(frm, "lstSearch_ItemActivate")
        Assert.Equal("Zebra task", CType(pOLA.GetItemFromOid(t.Oid, ItemType.Task), Task).Subject)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub RecentBirthdaysFollowTheDayRange()
        Fresh()
        Dim c As Contact = NewContact("Later", "")
        c.Birthday = Today.AddDays(10).AddYears(-40) : c.Save()
        Dim s As Contact = NewContact("Soon", "")
        s.Birthday = Today.AddDays(1).AddYears(-30) : s.Save()
        NewContact("None", "")
        Dim frm As New frmViewBirthday
        frm.Show()
        Assert.Equal(New String() {"Soon"}, ListTexts(frm.lstContacts))
        frm.cmbDays.SelectedItem = "0"
        Assert.Equal(0, frm.lstContacts.Items.Count)
        frm.cmbDays.SelectedItem = "-"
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
        Assert.Equal(New String() {"Today"}, ListTexts(frm.lstContacts))
        frm.cmbDays.SelectedItem = "-"
        Assert.Equal(2, frm.lstContacts.Items.Count)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ViewFilesEntersFolderAndOpensFile()
        Fresh()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "g3files-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(sDir, "sub"))
        File.WriteAllText(Path.Combine(sDir, "sub", "a.txt"), "x")
        sCurDirectory = sDir.Replace("/", "\")
        Dim frm As New frmViewFiles
        frm.Show()
        Assert.Equal(New String() {"sub"}, ListTexts(frm.lstFiles))
        frm.lstFiles.Items(0).Selected = True
        Raise(frm, "lstFiles_ItemActivate")
        Assert.Equal(New String() {"a.txt"}, ListTexts(frm.lstFiles))
        frm.lstFiles.Items(0).Selected = True
        Dim sOut As String = Stdout(Sub() Raise(frm, "lstFiles_ItemActivate"))
        Assert.Equal("open " & sCurDirectory & "\sub\a.txt", sOut.Trim())
        frm.btnUpOneLevel.PerformClick()
        Assert.Equal(New String() {"sub"}, ListTexts(frm.lstFiles))
        frm.Close() : frm.Dispose()
        Assert.Equal(sDir.Replace("/", "\"), sCurDirectory)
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
        Assert.Equal("90", frm.lblDateCalc.Text)
        Assert.Equal(Format(15.0, "Currency"), frm.lblIntCalc.Text)
        Assert.Equal(Format(1015.0, "Currency"), frm.lblTotalCalc.Text)
        For Each p As String() In New String()() {New String() {"weeks", "13"}, New String() {"months", "2"}, New String() {"quarters", "0"}, New String() {"years", "0"}}
            frm.cmbIn.SelectedItem = p(0)
            Assert.Equal(p(1), frm.lblDateCalc.Text)
        Next
        frm.mnuClear.PerformClick()
        Assert.Equal("0", frm.lblDateCalc.Text)
        Assert.Equal("", frm.txtSum.Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ExportThenImportRestoresTheData()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Acme")
        c.JobTitle = "Boss" : c.Body = "Likes tea" & vbCrLf & "Shoe Size = 38" & vbCrLf : c.Save()
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Meet" : ap.Start = #5/6/2024 10:00:00 AM# : ap.End = #5/6/2024 11:00:00 AM# : ap.Save()
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Call back" : t.Save()
        AdoUpdate("INSERT INTO CONTACT_PROFILES (CP_ID, CP_CONTACT_ID, CP_NAME, CP_VALUE, CP_TYPE) VALUES (1, " & c.Oid & ", 'Shoe Size', '38', 3)")
        AdoUpdate("INSERT INTO APPOINTS_CONTACTS (AC_ID, AC_APPOINT_ID, AC_CONTACT_ID, AC_ROLE, AC_NOTE) VALUES (1, " & ap.Oid & ", " & c.Oid & ", 2, 'host')")
        AdoUpdate("INSERT INTO CONTACT_NOTES (CN_ID, CN_CONTACT_ID, CN_SUBJECT, CN_NOTE) VALUES (1, " & c.Oid & ", 'Met', 'at the fair')")
        Dim sFile As String = Path.Combine(Path.GetTempPath(), "g3-" & Guid.NewGuid().ToString("N") & ".xml")

        Dim frm As New frmExportData(True)
        frm.Show()
        Dim sMsg As String = ""
        WhenAsked(frm.saveDlg, sFile)
        WhenMessage(Sub(s) sMsg = s)
        frm.btnExport.PerformClick()
        Assert.Equal("All BIM data successfully exported to '" & sFile & "'", sMsg)
        frm.Dispose()

        Fresh()
        frm = New frmExportData(False)
        frm.Show()
        WhenAsked(frm.openDlg, sFile)
        frm.btnExport.PerformClick()
        Assert.False(frm.Visible)
        frm.Dispose()
        pOLA = New OutlookApplication(Nothing)
        Assert.Equal(1, pOLA.Contacts.Items.Count)
        Dim c2 As Contact = pOLA.Contacts.Items(0)
        Assert.Equal("Boss", c2.JobTitle)
        Assert.Equal("38", GetBodyCustomData(c2)("Shoe Size"))
        Assert.Equal("Likes tea", GetBodyNote(c2).Trim())
        Dim ap2 As Appointment = pOLA.Calendar.Items(0)
        Assert.Equal("Meet", ap2.Subject)
        Assert.Equal(#5/6/2024 10:00:00 AM#, ap2.Start)
        Assert.Equal("Call back", CType(pOLA.Tasks.Items(0), Task).Subject)
        Assert.Equal(3, CInt(AdoGetFirstField("SELECT CP_TYPE FROM CONTACT_PROFILES WHERE CP_NAME='Shoe Size' AND CP_CONTACT_ID=" & c2.Oid)))
        Assert.Equal("host", AdoGetFirstField("SELECT AC_NOTE FROM APPOINTS_CONTACTS WHERE AC_ROLE=2 AND AC_CONTACT_ID=" & c2.Oid & " AND AC_APPOINT_ID=" & ap2.Oid))
        Assert.Equal("at the fair", AdoGetFirstField("SELECT CN_NOTE FROM CONTACT_NOTES WHERE CN_SUBJECT='Met' AND CN_CONTACT_ID=" & c2.Oid))
        File.Delete(sFile)
    End Sub

    <Fact>
    Public Sub HelpOpensAnExistingPageForEachScreen()
        Fresh()
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        Dim sOut As String = Stdout(Sub()
                                        Dim menus As MenuItem() = {frm.mnuHelp1, frm.mnuHelp2, frm.mnuHelp2, frm.mnuHelp4}
                                        For i As Integer = 0 To 3
                                            frm.tabPane.SelectedIndex = i
                                            menus(i).PerformClick()
                                        Next
                                        Dim b As New frmViewBirthday : b.mnuHelp.PerformClick() : b.Dispose()
                                        Dim d As New frmDateFinCalc : d.mnuHelp.PerformClick() : d.Dispose()
                                        Dim v As New frmViewFiles : v.mnuHelp.PerformClick() : v.Dispose()
                                    End Sub)
        frm.Close() : frm.Dispose()
        Dim lines As String() = sOut.Trim().Split(New Char() {ControlChars.Lf})
        Assert.Equal(7, lines.Length)
        For Each s As String In lines
            Assert.StartsWith("open ", s)
            Assert.True(File.Exists(s.Substring(5).Replace("\", "/")), s)
        Next
        Assert.EndsWith("\Smarty4.html", lines(3))
        Assert.EndsWith("\DateFinCalculator.html", lines(5))
    End Sub
End Class
