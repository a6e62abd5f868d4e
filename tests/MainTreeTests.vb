Imports System.IO
Imports System.Reflection
Imports InTheHand.PocketOutlook

' The main window's Profiles tab: start, the profiles tree and what its menus open.
Public Class MainTreeTests

    ''' <summary>
    ''' Creates and saves one Pocket Outlook contact and returns its Oid, which tests pass to
    ''' GetItemFromOid or compare with the number at the end of a node's Tag.
    ''' </summary>
    Private Shared Function AddContact(ByVal sFirst As String, ByVal sLast As String, ByVal sCompany As String, ByVal sDept As String, ByVal sCats As String) As Integer
        Dim c As Contact = pOLA.CreateContact()
        c.FirstName = sFirst : c.LastName = sLast : c.CompanyName = sCompany : c.Department = sDept : c.Categories = sCats
        ' A company is a contact without names, filed under its own name.
        If sFirst = "" And sLast = "" Then c.FileAs = sCompany
        c.Save()
        Return c.Oid
    End Function

    ' A fresh start with the main window open (Load reads the Pocket Outlook store saved so far).
    Private Shared Function OpenMain() As frmMain
        ' sErrMsg and the three sort modes are shared globals that earlier tests or menu clicks
        ' may have changed, so each window starts with company order for categories and groups and
        ' first-last order for departments.
        sErrMsg = ""
        iSortByCat = ciSortByCompany : iSortByGrp = ciSortByCompany : iSortByDep = ciSortByFirstLast
        Dim frm As New frmMain(New frmSplash)
        frm.Show()
        Return frm
    End Function

    ' A tap on a node: the tree selects it, then raises AfterSelect as a mouse action.
    Private Shared Sub Tap(ByVal frm As frmMain, ByVal node As TreeNode)
        ' Setting SelectedNode in code raises AfterSelect with TreeViewAction.Unknown, so the
        ' private handler is called again by reflection with ByMouse; tests that only set
        ' SelectedNode select a node without that tap. Renaming the handler makes GetMethod return
        ' Nothing and Invoke throw.
        frm.treeProfiles.SelectedNode = node
        GetType(frmMain).GetMethod("treeProfiles_AfterSelect", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(frm, New Object() {frm.treeProfiles, New TreeViewEventArgs(node, TreeViewAction.ByMouse)})
    End Sub

    ''' <summary>
    ''' Matches on the text with its count stripped, so "Business" finds a node shown as "Business
    ''' (1)"; returns Nothing when no child matches, which makes the next use of the result fail.
    ''' </summary>
    Private Shared Function Child(ByVal node As TreeNode, ByVal sName As String) As TreeNode
        For Each n As TreeNode In node.Nodes
            If GetStringNoNumber(n.Text) = sName Then Return n
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Joins the raw texts of the direct children, counts included, with "|", e.g. "&lt;All
    ''' Categories&gt;|&lt;No Category&gt;|Business".
    ''' </summary>
    Private Shared Function Names(ByVal node As TreeNode) As String
        Dim s As New List(Of String)
        For Each n As TreeNode In node.Nodes
            s.Add(n.Text)
        Next
        Return String.Join("|", s)
    End Function

    <Fact>
    Public Sub StartBuildsDatabaseAndOpensMainWindow()
        Fresh()
        ' TermADO closes the database so the start-up path opens it itself, and deleting the file
        ' makes start-up build a new one.
        TermADO()
        Dim sDb As String = "/My Documents/SolviRa/profiles.cdb"
        If File.Exists(sDb) Then File.Delete(sDb)
        sErrMsg = ""
        Dim sTree As String = Nothing
        ' Once the main window has loaded (its hour timer runs), note its tree and close it.
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     Dim m As frmMain = TryCast(f, frmMain)
                                     If m IsNot Nothing AndAlso m.tmrHour.Enabled Then
                                         ' Stopping first keeps later ticks from closing the
                                         ' window a second time.
                                         tmr.Stop()
                                         sTree = m.treeProfiles.Nodes(0).Text & ": " & Names(m.treeProfiles.Nodes(0))
                                         m.Close()
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        ' The splash's Load does the start-up work and runs the main window; Main returns once it
        ' has closed.
        Main()
        ' sErrMsg was cleared before Main, so an empty value means no start-up step recorded an
        ' error.
        Assert.Equal("", sErrMsg)
        Assert.True(File.Exists(sDb))
        ' An empty contact store yields a root with just the two fixed category nodes.
        Assert.Equal("My Profiles: <All Categories>|<No Category>", sTree)
    End Sub

    <Fact>
    Public Sub BrowseCategoryCompanyDepartmentPerson()
        Fresh()
        AddContact("", "", "Acme", "", "Business")
        Dim lAnn As Integer = AddContact("Ann", "Lee", "Acme", "Sales", "Business")
        AddContact("Bob", "Brown", "", "", "")
        Dim frm As frmMain = OpenMain()
        Dim root As TreeNode = frm.treeProfiles.Nodes(0)
        ' Before any tap the category nodes carry no count; tapping one fills its children and
        ' adds the count to its text.
        Assert.Equal("<All Categories>|<No Category>|Business", Names(root))

        Tap(frm, Child(root, "Business"))
        Assert.Equal("Business (1)", Child(root, "Business").Text)
        Dim acme As TreeNode = Child(Child(root, "Business"), "Acme")
        Assert.Equal(0, acme.ImageIndex)
        Tap(frm, acme)
        Assert.Equal("Sales", Names(acme))
        Assert.Equal(2, acme.Nodes(0).ImageIndex)
        Tap(frm, acme.Nodes(0))
        Assert.Equal("Ann Lee", Names(acme.Nodes(0)))
        ' A person node's Tag ends in the contact's Oid, e.g. "Acme 12" gives 12 through
        ' GetLastStringNumber.
        Assert.Equal(lAnn, GetLastStringNumber(acme.Nodes(0).Nodes(0).Tag))

        ' People without category or company sit under <No Category> / <No Company>.
        Tap(frm, Child(root, "<No Category>"))
        Dim noCo As TreeNode = Child(Child(root, "<No Category>"), "<No Company>")
        Tap(frm, noCo)
        Assert.Equal("Bob Brown", Names(noCo))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub FilterThenRefreshTree()
        Fresh()
        AddContact("Ann", "Lee", "Acme", "", "Business")
        AddContact("Bob", "Brown", "Bolt", "", "Personal")
        Dim frm As frmMain = OpenMain()
        ' The filter "Ann" keeps only Ann, so Personal, which holds just Bob, is left out of the
        ' rebuilt tree.
        frm.txtProfileFilter.Text = "Ann"
        frm.btnProfileFilter.PerformClick()
        Dim root As TreeNode = frm.treeProfiles.Nodes(0)
        Assert.Equal("<All Categories>|<No Category>|Business", Names(root))
        Tap(frm, Child(root, "<All Categories>"))
        Assert.Equal("Acme", Names(Child(root, "<All Categories>")))

        ' A contact added meanwhile shows after Refresh on the selected node.
        AddContact("Anne", "Moss", "Zeta", "", "Personal")
        ' "Anne" also contains "Ann", so refreshing the selected node under the filter that is
        ' still set adds Zeta next to Acme.
        frm.menuCatRefresh.PerformClick()
        Assert.Equal("Acme|Zeta", Names(Child(root, "<All Categories>")))
        ' Clearing the filter and refreshing the whole tree brings all categories back.
        frm.txtProfileFilter.Text = ""
        ' The whole-tree refresh rebuilds the root, and with the filter cleared Personal returns.
        frm.mnuRefresh1.PerformClick()
        Assert.Equal("<All Categories>|<No Category>|Business|Personal", Names(frm.treeProfiles.Nodes(0)))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub SortCategoryByCompanyFirstLastLastFirst()
        Fresh()
        AddContact("Ann", "Lee", "Acme", "", "Business")
        AddContact("Zed", "Adams", "Bolt", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Assert.Equal("Acme|Bolt", Names(cat))
        ' First-last lists people instead of companies, ordered by first name; last-first orders
        ' by last name, so Adams comes before Lee, and the two menu checks exclude each other.
        frm.menuCatSortByFirstLast.PerformClick()
        Assert.Equal("Ann Lee|Zed Adams", Names(cat))
        Assert.Equal(3, cat.Nodes(0).ImageIndex)
        frm.menuCatSortByLastFirst.PerformClick()
        Assert.Equal("Adams, Zed|Lee, Ann", Names(cat))
        Assert.True(frm.menuCatSortByLastFirst.Checked And Not frm.menuCatSortByFirstLast.Checked)
        frm.menuCatSortByCompany.PerformClick()
        Assert.Equal("Acme|Bolt", Names(cat))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub NewCompanyInCategoryTakesItsCategory()
        Fresh()
        AddContact("Ann", "Lee", "Acme", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim sTitle As String = Nothing
        ' The callback receives the profile form that the menu opens and captures its title for
        ' the assert below.
        WhenShown(Of frmProfile)(Sub(f)
                                     sTitle = f.Text
                                 End Sub)
        frm.mnuNewCompany.PerformClick()
        Assert.Equal("Company Profile", sTitle)
        ' The new company is saved under the placeholder name "CompanyNoname"; the test treats 0
        ' from GetCompanyID as not found.
        Dim lOID As Integer = GetCompanyID("CompanyNoname")
        Assert.NotEqual(0, lOID)
        ' The new company takes the selected category, the category count rises from 1 to 2, and
        ' the new node is left selected.
        Assert.Equal("Business", CType(pOLA.GetItemFromOid(lOID, ItemType.Contact), Contact).Categories)
        Assert.Equal("Business (2)", cat.Text)
        Assert.Same(Child(cat, "CompanyNoname"), frm.treeProfiles.SelectedNode)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub NewCompanyUnderCompanyIsItsSubsidiary()
        Fresh()
        Dim lAcme As Integer = AddContact("", "", "Acme", "", "Business")
        AddContact("Ann", "Lee", "Acme", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim acme As TreeNode = Child(cat, "Acme")
        Tap(frm, acme)
        WhenShown(Of frmProfile)(Sub(f) Return)
        frm.mnuNewCompany.PerformClick()
        Dim lNew As Integer = GetCompanyID("CompanyNoname")
        ' When it is created under a company node, the new company is stored in CHILD_COMPANIES
        ' with Acme's Oid as its parent and appears as a child of Acme's node.
        Assert.Equal(lAcme, CInt(AdoGetFirstField("SELECT CCO_PARENT_ID FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & lNew)))
        Assert.NotNull(Child(acme, "CompanyNoname"))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub NewPersonInCompanyOrDepartmentTakesCompanyDepartmentAndCategories()
        Fresh()
        AddContact("", "", "Acme", "", "Business, VIP")
        AddContact("Ann", "Lee", "Acme", "Sales", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim acme As TreeNode = Child(cat, "Acme")
        Tap(frm, acme)
        WhenShown(Of frmProfile)(Sub(f) Return)
        frm.mnuNewPerson.PerformClick()
        Dim pers As TreeNode = Child(acme, "Noname Noname")
        Dim c As Contact = pOLA.GetItemFromOid(GetLastStringNumber(pers.Tag), ItemType.Contact)
        Assert.Equal("Acme", c.CompanyName)
        ' The new person copies the company contact's categories, "Business, VIP", not Ann's
        ' "Business", and its Tag is the company name, a space and its Oid.
        Assert.Equal("Business, VIP", c.Categories)
        Assert.Equal("Acme " & c.Oid, pers.Tag)
        ' Under an opened department, whose node text carries its count, the person takes its name.
        Dim sales As TreeNode = Child(acme, "Sales")
        ' Tapping the department loads it and adds its count, "Sales (1)"; a person created while
        ' it is selected gets Department "Sales".
        Tap(frm, sales)
        Assert.Equal("Sales (1)", sales.Text)
        WhenShown(Of frmProfile)(Sub(f) Return)
        frm.mnuNewPerson.PerformClick()
        c = pOLA.GetItemFromOid(GetLastStringNumber(Child(sales, "Noname Noname").Tag), ItemType.Contact)
        Assert.Equal("Sales", c.Department)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub TapOnPersonViewsProfileAndRenamesNode()
        Fresh()
        Dim lAnn As Integer = AddContact("Ann", "Lee", "", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim noCo As TreeNode = Child(cat, "<No Company>")
        Tap(frm, noCo)
        Dim oid As Integer = 0
        Dim sTitle As String = Nothing
        ' The profile shows the tapped person; a name changed meanwhile shows in the tree after it.
        WhenShown(Of frmProfile)(Sub(f)
                                     ' While the profile is open, lSelItemOID holds the tapped
                                     ' person's Oid; the last name is changed and saved inside the
                                     ' callback, and after the dialog the node text shows the new
                                     ' name.
                                     sTitle = f.Text : oid = lSelItemOID
                                     Dim c As Contact = pOLA.GetItemFromOid(lAnn, ItemType.Contact)
                                     c.LastName = "Moss" : c.Save()
                                 End Sub)
        Tap(frm, noCo.Nodes(0))
        Assert.Equal("Person's Profile", sTitle)
        Assert.Equal(lAnn, oid)
        Assert.Equal("Ann Moss", noCo.Nodes(0).Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ViewFeaturesOpensFeaturesTabWithCommonTemplate()
        Fresh()
        Dim lAcme As Integer = AddContact("", "", "Acme", "", "Business")
        AddContact("Ann", "Lee", "Acme", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        ' Setting SelectedNode without a tap is enough for the company menus, which act on the
        ' selected node.
        frm.treeProfiles.SelectedNode = Child(cat, "Acme")
        Dim iTab As Integer = -1
        WhenShown(Of frmProfile)(Sub(f) iTab = f.tabPane.SelectedIndex)
        frm.menuComViewFeatures.PerformClick()
        ' A company gets the features of the "Common Company Profile" template.
        Assert.Equal(1, iTab)
        ' The features tab is index 1, and opening it set up Acme's rows from the template,
        ' including the "Stock Exchange Symbol" detail that DatabaseTests finds among the seed
        ' rows.
        Assert.Equal("Stock Exchange Symbol", AdoGetFirstField("SELECT CP_NAME FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & lAcme))
        ' Set up for a company that is not the selected one, the rows are that company's own.
        Dim lBolt As Integer = AddContact("", "", "Bolt", "", "Business")
        ' SetupCommonProfile, called for a company that is not selected, still keys the rows by
        ' that company's Oid.
        SetupCommonProfile(pOLA.GetItemFromOid(lBolt, ItemType.Contact), True)
        Assert.Equal("Stock Exchange Symbol", AdoGetFirstField("SELECT CP_NAME FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & lBolt))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub DeleteAndLinksDoNothingOnNoCompany()
        Fresh()
        AddContact("Ann", "Lee", "", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim noCo As TreeNode = Child(cat, "<No Company>")
        Tap(frm, noCo)
        ' "<No Company>" has no profile: neither Delete nor a link screen makes one or removes anything.
        frm.mnuDelete1.PerformClick()
        frm.mnuNotes1.PerformClick()
        Assert.Equal(1, pOLA.Contacts.Items.Count)
        Assert.Same(noCo, frm.treeProfiles.SelectedNode)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub LinkScreensGetTheSelectedContact()
        Fresh()
        Dim lAcme As Integer = AddContact("", "", "Acme", "", "Business")
        Dim lAnn As Integer = AddContact("Ann", "Lee", "Acme", "", "Business")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Business")
        Tap(frm, cat)
        Dim acme As TreeNode = Child(cat, "Acme")
        Tap(frm, acme)
        frm.treeProfiles.SelectedNode = acme.Nodes(0)
        Dim lParent As Integer = 0
        WhenShown(Of frmViewNotes)(Sub(f) lParent = f.lNoteValParent)
        frm.menuPrsNotes.PerformClick()
        ' The notes screen receives the selected person's Oid as its parent.
        Assert.Equal(lAnn, lParent)

        frm.treeProfiles.SelectedNode = acme
        Dim iEmp As Integer = -1
        WhenShown(Of frmViewEmployees)(Sub(f) iEmp = f.lstList.Items.Count)
        frm.mnuEmployees1.PerformClick()
        ' The employees screen for Acme lists its one person and leaves lSelItemOID at Acme's Oid.
        Assert.Equal(1, iEmp)
        Assert.Equal(lAcme, lSelItemOID)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub PersonalGroupShowsUnderCategoryAndTakesNewPerson()
        Fresh()
        AddContact("Ann", "Lee", "", "", "Personal")
        ' The row frmEditGroups' New writes for the name typed into its InputBox.
        sCurCategory = "Personal"
        ' The ID comes from AdoGetID, and the category column matches sCurCategory, Personal.
        Dim lGrp As Integer = AdoGetID("PERSONAL_GROUPS")
        AdoUpdate("INSERT INTO PERSONAL_GROUPS (PG_ID, PG_CATEGORY, PG_NAME) VALUES (" & lGrp & ", 'Personal', 'Friends')")
        Dim frm As frmMain = OpenMain()
        Dim cat As TreeNode = Child(frm.treeProfiles.Nodes(0), "Personal")
        Tap(frm, cat)
        Dim grp As TreeNode = Child(cat, "Friends")
        Assert.Equal(24, grp.ImageIndex)
        Tap(frm, grp)
        ' The group holds no contact yet, so its count shows (0) and the person made through it
        ' becomes its first child, Nodes(0).
        Assert.Equal("Friends (0)", grp.Text)
        WhenShown(Of frmProfile)(Sub(f) Return)
        frm.mnuNewPerson.PerformClick()
        Dim lNew As Integer = GetLastStringNumber(grp.Nodes(0).Tag)
        ' Creating a person under a group writes a CONTACT_PGROUPS row that links the person to
        ' that group and gives the person the group's category.
        Assert.Equal(lGrp, CInt(AdoGetFirstField("SELECT CPG_GROUP_ID FROM CONTACT_PGROUPS WHERE CPG_CONTACT_ID=" & lNew)))
        Assert.Equal("Personal", CType(pOLA.GetItemFromOid(lNew, ItemType.Contact), Contact).Categories)
        frm.Close() : frm.Dispose()
    End Sub
End Class
