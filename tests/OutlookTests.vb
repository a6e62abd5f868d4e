Imports InTheHand.PocketOutlook

' The Pocket Outlook stand-in through the program's own code. Each test starts from an empty
' store: the store file is deleted before the session object is created.
Public Class OutlookTests
    Private Shared Sub NewStore()
        Dim sStore As String = "\My Documents\pim.xml".Replace("\"c, IO.Path.DirectorySeparatorChar)
        If IO.File.Exists(sStore) Then IO.File.Delete(sStore)
        pOLA = New OutlookApplication(Nothing)
    End Sub

    Private Shared Function NewContact(ByVal sFirst As String, ByVal sCompany As String) As Contact
        Dim c As Contact = pOLA.CreateContact
        c.FirstName = sFirst : c.LastName = "Test" : c.CompanyName = sCompany
        c.Save()
        Return c
    End Function

    <Fact>
    Public Sub CreatedCompanyIsFoundAgainByTheTreeFilters()
        NewStore()
        sCurCategory = "Clients"
        Dim lOid As Integer = CreateCompanyAsNeeded("Acme Test")
        Assert.True(lOid > 0)
        ' The tree's company node key carries a count, which GetCompanyID strips.
        Assert.Equal(lOid, GetCompanyID("Acme Test (0)"))
        Assert.Equal(lOid, CreateCompanyAsNeeded("Acme Test"))
        Assert.Equal(0, CInt(GetEmployeesCount("Acme Test")))
        ' The category node's filter finds it too, also after a restart.
        pOLA = New OutlookApplication(Nothing)
        Dim col As OutlookItemCollection = pOLA.Contacts.Items.Restrict("[Categories] = ""Clients""")
        Assert.Equal(1, col.Count)
        Assert.Equal(lOid, col(0).Oid)
        sCurCategory = ""
    End Sub

    <Fact>
    Public Sub ChangeCompanyForAllContactsMovesTheEmployees()
        NewStore()
        CreateCompanyAsNeeded("Old Co")
        Dim a As Contact = NewContact("Ann", "Old Co")
        Dim b As Contact = NewContact("Bob", "Old Co")
        NewContact("Cy", "Elsewhere")
        Assert.Equal(2, CInt(GetEmployeesCount("Old Co")))
        ChangeCompanyForAllContacts("Old Co", "New Co")
        Assert.Equal(0, pOLA.Contacts.Items.Restrict("[CompanyName] = ""Old Co""").Count)
        pOLA = New OutlookApplication(Nothing)
        Assert.Equal("New Co", CType(pOLA.GetItemFromOid(a.Oid, ItemType.Contact), Contact).CompanyName)
        Assert.Equal("New Co", CType(pOLA.GetItemFromOid(b.Oid, ItemType.Contact), Contact).CompanyName)
        Assert.Equal(1, pOLA.Contacts.Items.Restrict("[CompanyName] = ""Elsewhere""").Count)
    End Sub

    <Fact>
    Public Sub PopulateSearchListFindsContactAppointmentAndTask()
        NewStore()
        InitProcesses()
        sCurCategory = csAllCategoriesNode
        Dim c As Contact = NewContact("Ann", "Zoo")
        c.JobTitle = "Zebrafish keeper" : c.Save()
        Dim ap As Appointment = pOLA.CreateAppointment
        ap.Subject = "Lunch about zebrafish" : ap.Start = Now : ap.End = Now.AddHours(1) : ap.Save()
        Dim t As Task = pOLA.CreateTask
        t.Subject = "Feed" : t.Body = "Feed the ZEBRAFISH" : t.Save()
        NewContact("Bob", "Other").Save()

        Dim lst As New ListView
        PopulateSearchList("zebrafish", lst)
        Assert.Equal(3, lst.Items.Count)
        Dim ids As New List(Of String)
        For Each lvi As ListViewItem In lst.Items
            ids.Add(lvi.SubItems(lvi.SubItems.Count - 1).Text)
        Next
        Assert.Equal(New String() {CStr(c.Oid), CStr(ap.Oid), CStr(t.Oid)}, ids.ToArray())
        sCurCategory = ""
    End Sub
End Class
