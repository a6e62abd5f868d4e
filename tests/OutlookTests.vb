Imports InTheHand.PocketOutlook

' The Pocket Outlook stand-in through the program's own code. Each test starts from an empty store.
Public Class OutlookTests
    <Fact>
    Public Sub CreatedCompanyIsFoundAgainByTheTreeFilters()
        Fresh()
        ' sCurCategory is shared state the program reads. It is set so the new company lands in
        ' "Clients", and it is cleared at the end so later tests don't inherit it.
        sCurCategory = "Clients"
        Dim lOid As Integer = CreateCompanyAsNeeded("Acme Test")
        Assert.True(lOid > 0)
        ' The tree's company node key carries a count, which GetCompanyID strips.
        Assert.Equal(lOid, GetCompanyID("Acme Test (0)"))
        ' A second call with the same name returns the existing company's Oid rather than creating
        ' another contact.
        Assert.Equal(lOid, CreateCompanyAsNeeded("Acme Test"))
        Assert.Equal(0, CInt(GetEmployeesCount("Acme Test")))
        ' The category node's filter finds it too, also after a restart.
        pOLA = New OutlookApplication(Nothing)
        ' pOLA was replaced just above, so this filter reads the saved store, not objects still
        ' held in memory.
        Dim col As OutlookItemCollection = pOLA.Contacts.Items.Restrict("[Categories] = ""Clients""")
        Assert.Equal(1, col.Count)
        Assert.Equal(lOid, col(0).Oid)
        sCurCategory = ""
    End Sub

    <Fact>
    Public Sub ChangeCompanyForAllContactsMovesTheEmployees()
        Fresh()
        CreateCompanyAsNeeded("Old Co")
        Dim a As Contact = NewContact("Ann", "Old Co")
        Dim b As Contact = NewContact("Bob", "Old Co")
        NewContact("Cy", "Elsewhere")
        Assert.Equal(2, CInt(GetEmployeesCount("Old Co")))
        ' Cy works at another company and is the control: only the two Old Co contacts may move.
        ChangeCompanyForAllContacts("Old Co", "New Co")
        Assert.Equal(0, pOLA.Contacts.Items.Restrict("[CompanyName] = ""Old Co""").Count)
        ' Reopening proves the new company name was saved, not just changed in memory.
        pOLA = New OutlookApplication(Nothing)
        Assert.Equal("New Co", CType(pOLA.GetItemFromOid(a.Oid, ItemType.Contact), Contact).CompanyName)
        Assert.Equal("New Co", CType(pOLA.GetItemFromOid(b.Oid, ItemType.Contact), Contact).CompanyName)
        Assert.Equal(1, pOLA.Contacts.Items.Restrict("[CompanyName] = ""Elsewhere""").Count)
    End Sub

    <Fact>
    Public Sub PopulateSearchListFindsContactAppointmentAndTask()
        Fresh()
        ' Clears any process flag left begun by an earlier test; ProcTests shows a second begin is
        ' refused until EndProcess.
        InitProcesses()
        sCurCategory = csAllCategoriesNode
        Dim c As Contact = NewContact("Ann", "Zoo")
        c.JobTitle = "Zebrafish keeper" : c.Save()
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Lunch about zebrafish" : ap.Start = Now : ap.End = Now.AddHours(1) : ap.Save()
        Dim t As Task = pOLA.CreateTask
        ' The body is in capitals, so the match ignores case. Bob's contact contains no
        ' "zebrafish" and must stay out, giving exactly 3 rows.
        t.Subject = "Feed" : t.Body = "Feed the ZEBRAFISH" : t.Save()
        NewContact("Bob", "Other").Save()

        Dim lst As New ListView
        PopulateSearchList("zebrafish", lst)
        Assert.Equal(3, lst.Items.Count)
        Dim ids As New List(Of String)
        For Each lvi As ListViewItem In lst.Items
            ' The last subitem of each row holds the item's Oid; the expected order is contact,
            ' appointment, task.
            ids.Add(lvi.SubItems(lvi.SubItems.Count - 1).Text)
        Next
        Assert.Equal(New String() {CStr(c.Oid), CStr(ap.Oid), CStr(t.Oid)}, ids.ToArray())
        sCurCategory = ""
    End Sub
End Class
