Imports System.Reflection
Imports InTheHand.PocketOutlook

' Jobs 30-44: the profile screen (frmProfile) of a company or a person.
Public Class ProfileTests
    ''' <summary>
    ''' Builds and saves a contact. With empty first and last names it counts as a company and is
    ''' filed under the company name; otherwise it is filed as "Last, First". For example,
    ''' ("Ann","Lee","") gives "Lee, Ann", and ("","","Acme") gives "Acme".
    ''' </summary>
    Private Shared Function NewContact(ByVal sFirst As String, ByVal sLast As String, ByVal sCompany As String) As Contact
        Dim c As Contact = pOLA.CreateContact()
        c.FirstName = sFirst : c.LastName = sLast : c.CompanyName = sCompany
        c.FileAs = IIf(sFirst & sLast = "", sCompany, sLast & ", " & sFirst)
        c.Save()
        Return c
    End Function

    ' Opens the profile of c as frmMain's btnViewProfile does; bNew opens it editable.
    Private Shared Function Open(ByVal c As Contact, Optional ByVal bNew As Boolean = True) As frmProfile
        ' frmProfile takes its contact from these shared globals, so they are set before the form
        ' is created and shown.
        lSelItemOID = c.Oid
        ' Same rule as NewContact: no first and no last name means a company profile.
        bSelItemCompany = (c.FirstName & c.LastName = "")
        bSelItemNew = bNew
        ' Cleared so a deletion flag left by an earlier test cannot change what closing the form
        ' does.
        bSelItemDelete = False
        Dim frm As New frmProfile
        frm.Show()
        Return frm
    End Function

    ' Clicks the row with key sKey in lst (its ItemActivate follows a click).
    Private Shared Sub Pick(ByVal frm As frmProfile, ByVal lst As ListView, ByVal sKey As String)
        For Each lvi As ListViewItem In lst.Items
            ' Selects only the row whose last column equals sKey and deselects each other row, so
            ' the handler sees exactly one selection.
            lvi.Selected = (lvi.SubItems(lst.Columns.Count - 1).Text = sKey)
        Next
        ' Raise calls the form's handler by name, choosing lstDetails_ItemActivate or
        ' lstProfile_ItemActivate by which list was passed.
        Raise(frm, IIf(lst Is frm.lstDetails, "lstDetails", "lstProfile") & "_ItemActivate", lst)
    End Sub

    ''' <summary>
    ''' Returns the value column of the row keyed sKey, or Nothing when no such row is listed. Tests
    ''' use Nothing for a hidden row and "" for a shown, empty one.
    ''' </summary>
    Private Shared Function Row(ByVal lst As ListView, ByVal sKey As String) As String
        Dim lvi As ListViewItem = GetListViewItem(lst, sKey)
        If lvi Is Nothing Then Return Nothing
        Return lvi.SubItems(1).Text
    End Function

    Private Shared Sub Click(ByVal ctl As Control)
        ' OnClick is protected, so reflection invokes it to raise Click on controls such as labels
        ' and check boxes that have no PerformClick.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {EventArgs.Empty})
    End Sub

    ' A template "Car": a lookup detail, a date detail and a link detail with a default value.
    Private Shared Sub CarTemplate()
        ' Template 10 gets details 11, 12 and 13. Only 13 has CTD_URL=1 and a default value, and
        ' only 11 has a lookup query.
        AdoUpdate("INSERT INTO CONTACT_TEMPLATES(CT_ID, CT_NAME, CT_DESC, CT_DEPR) VALUES(10, 'Car', 'A car', 0)")
        AdoUpdate("INSERT INTO CONTACT_TEMPLATE_DETAILS(CTD_ID, CTD_TEMPLATE_ID, CTD_NAME, CTD_TYPE, CTD_IMPORTANCE, CTD_DEPR, CTD_LOOKUP, CTD_URL) VALUES(11, 10, 'Make', 8, 1, 0, 'SELECT PG_NAME FROM PERSONAL_GROUPS ORDER BY PG_NAME', 0)")
        AdoUpdate("INSERT INTO CONTACT_TEMPLATE_DETAILS(CTD_ID, CTD_TEMPLATE_ID, CTD_NAME, CTD_TYPE, CTD_FORMAT, CTD_IMPORTANCE, CTD_DEPR, CTD_URL) VALUES(12, 10, 'Bought', 7, 2, 1, 0, 0)")
        AdoUpdate("INSERT INTO CONTACT_TEMPLATE_DETAILS(CTD_ID, CTD_TEMPLATE_ID, CTD_NAME, CTD_TYPE, CTD_IMPORTANCE, CTD_DEPR, CTD_DEF_VALUE, CTD_URL) VALUES(13, 10, 'Site', 8, 1, 0, 'www.example.org', 1)")
        ' These two rows are what the Make lookup lists; the query sorts by name, so index 1 is
        ' "Volvo".
        AdoUpdate("INSERT INTO PERSONAL_GROUPS(PG_ID, PG_CATEGORY, PG_NAME) VALUES(1, 'X', 'Audi')")
        AdoUpdate("INSERT INTO PERSONAL_GROUPS(PG_ID, PG_CATEGORY, PG_NAME) VALUES(2, 'X', 'Volvo')")
    End Sub

    ' Opens c on the Features tab with template "Car" applied.
    Private Shared Function OpenWithCar(ByVal c As Contact) As frmProfile
        CarTemplate()
        Dim frm As frmProfile = Open(c)
        ' Index 1 is the Features tab. The template must be selected in the combo before
        ' mnuTemplateAdd applies it to the contact.
        frm.tabPane.SelectedIndex = 1
        frm.cmbTemplate.SelectedIndex = frm.cmbTemplate.FindStringExact("Car")
        frm.mnuTemplateAdd.PerformClick()
        Return frm
    End Function

    Private Shared Function CP(ByVal c As Contact, ByVal iDetail As Integer) As String
        ' Returns the CP_ID of c's profile row made from template detail iDetail, as text, because
        ' that is the key Pick matches in lstProfile's last column.
        Return AdoGetFirstField("SELECT CP_ID FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & c.Oid & " AND CP_DETAIL_ID=" & iDetail).ToString()
    End Function

    Private Shared Function Reload(ByVal c As Contact) As Contact
        ' Re-reads the contact through pOLA so assertions see stored values rather than the test's
        ' own object.
        Return pOLA.GetItemFromOid(c.Oid, ItemType.Contact)
    End Function

    <Fact>
    Public Sub EditNamesAndBirthday()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Noname", "")
        Dim frm As frmProfile = Open(c)
        ' The three words typed below are split: the last becomes the last name, the rest the
        ' first name, and FileAs is rebuilt, giving "Berg, Anna Maria".
        Pick(frm, frm.lstDetails, "FirstName")
        frm.txtDetails.Text = "Anna Maria Berg"
        Pick(frm, frm.lstDetails, "Birthday")
        ' Birthday is a date row, so a date picker rather than the text box edits it.
        Assert.True(frm.m_picker2.Visible)
        frm.m_picker2.Value = New Date(1980, 5, 17)
        Pick(frm, frm.lstDetails, "JobTitle")
        frm.Close() : frm.Dispose()
        c = Reload(c)
        Assert.Equal("Anna Maria", c.FirstName)
        Assert.Equal("Berg", c.LastName)
        Assert.Equal("Berg, Anna Maria", c.FileAs)
        Assert.Equal(New Date(1980, 5, 17), c.Birthday)
        ' A person with only a first or only a last name is filed under that name alone.
        Dim b As Contact = NewContact("Bob", "", "")
        Dim z As Contact = NewContact("", "Zed", "")
        frm = Open(b)
        Pick(frm, frm.lstDetails, "FirstName")
        frm.txtDetails.Text = "Bobby"
        Pick(frm, frm.lstDetails, "JobTitle")
        frm.Close() : frm.Dispose()
        frm = Open(z)
        Pick(frm, frm.lstDetails, "LastName")
        frm.txtDetails.Text = "Zeta"
        Pick(frm, frm.lstDetails, "JobTitle")
        frm.Close() : frm.Dispose()
        ' With no last name Bob is filed as "Bobby"; with no first name Zed is filed as "Zeta".
        Assert.Equal("Bobby", Reload(b).FileAs)
        Assert.Equal("Zeta", Reload(z).FileAs)
    End Sub

    <Fact>
    Public Sub EditCompanyNameParentAndGroup()
        Fresh()
        ' Groups belong to a category. Group 7 is inserted under "Business" so the PersonalGroup
        ' combo of this category offers it.
        sCurCategory = "Business"
        AdoUpdate("INSERT INTO PERSONAL_GROUPS(PG_ID, PG_CATEGORY, PG_NAME) VALUES(7, 'Business', 'Key accounts')")
        Dim co As Contact = NewContact("", "", "Acme")
        Dim emp As Contact = NewContact("Ann", "Lee", "Acme")
        Dim frm As frmProfile = Open(co)
        Pick(frm, frm.lstDetails, "CompanyName")
        frm.txtDetails.Text = "Acme Ltd"
        Pick(frm, frm.lstDetails, "ParentCompany")
        frm.txtDetails.Text = "Holding"
        Pick(frm, frm.lstDetails, "PersonalGroup")
        Assert.True(frm.cmbDetails.Visible)
        ' Index 1 is the inserted group, as the Row check on the next line confirms.
        frm.cmbDetails.SelectedIndex = 1
        Assert.Equal("Key accounts", Row(frm.lstDetails, "PersonalGroup"))
        Pick(frm, frm.lstDetails, "BusinessTelephoneNumber")
        frm.Close() : frm.Dispose()
        ' Renaming the company refiles it under the new name and carries that name into the
        ' employee's CompanyName.
        Assert.Equal("Acme Ltd", Reload(co).FileAs)
        Assert.Equal("Acme Ltd", Reload(emp).CompanyName)
        ' The parent name matches no contact, so a company contact "Holding" is created and linked
        ' to Acme in CHILD_COMPANIES by Oid.
        Dim hold As Contact = pOLA.Contacts.Items.Find("[CompanyName] = ""Holding""")
        Assert.Equal(hold.Oid, CInt(AdoGetFirstField("SELECT CCO_PARENT_ID FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & co.Oid)))
        Assert.Equal(7, GetContactGroup(co.Oid, "Business"))
        ' The group set on the company is also given to its employee for the same category.
        Assert.Equal(7, GetContactGroup(emp.Oid, "Business"))
    End Sub

    <Fact>
    Public Sub EditCategoriesPassesThemToEmployees()
        Fresh()
        Dim co As Contact = NewContact("", "", "Acme")
        co.Categories = "Business" : co.Save()
        Dim emp As Contact = NewContact("Ann", "Lee", "Acme")
        Dim frm As frmProfile = Open(co)
        Pick(frm, frm.lstDetails, "Categories")
        ' On the Categories row btnEditGroups reads "..." and opens frmCategories. WhenShown is
        ' registered first because the dialog appears during the click.
        Assert.Equal("...", frm.btnEditGroups.Text)
        WhenShown(Of frmCategories)(Sub(f) f.AddCategory("VIP", True))
        frm.btnEditGroups.PerformClick()
        ' The added category follows the existing one, and closing passes the company's categories
        ' on to its employee.
        Assert.Equal("Business, VIP", Row(frm.lstDetails, "Categories"))
        frm.Close() : frm.Dispose()
        Assert.Equal("Business, VIP", Reload(emp).Categories)
    End Sub

    <Fact>
    Public Sub RenameGroupFromGroupRow()
        Fresh()
        sCurCategory = "Business"
        AdoUpdate("INSERT INTO PERSONAL_GROUPS(PG_ID, PG_CATEGORY, PG_NAME) VALUES(7, 'Business', 'Key accounts')")
        Dim c As Contact = NewContact("Ann", "Lee", "")
        Dim frm As frmProfile = Open(c)
        Pick(frm, frm.lstDetails, "PersonalGroup")
        ' The rename is written to PERSONAL_GROUPS, and the profile's combo is refilled with the
        ' new name at the same index.
        WhenShown(Of frmEditGroups)(Sub(f) f.txtGroupName.Text = "Top accounts")
        frm.btnEditGroups.PerformClick()
        Assert.Equal("Top accounts", AdoGetFirstField("SELECT PG_NAME FROM PERSONAL_GROUPS WHERE PG_ID=7"))
        Assert.Equal("Top accounts", frm.cmbDetails.Items(1).ToString())
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ShowAllAndAllowEditingToggles()
        Fresh()
        ' An option value of "1" under a row's name hides that row, as the options test below also
        ' shows; Show All lists it anyway.
        GetOption("Spouse") : SetOption("Spouse", "1")
        Dim c As Contact = NewContact("Ann", "Lee", "")
        ' Opened as not new, the form starts read-only: there is no edit box, and empty rows such
        ' as JobTitle are not listed.
        Dim frm As frmProfile = Open(c, False)
        Assert.False(frm.txtDetails.Visible)
        Assert.Null(Row(frm.lstDetails, "JobTitle"))
        ' Allowing editing lists empty rows with "", but the row hidden by its option stays absent
        ' until Show All.
        frm.mnuAllowEditing.PerformClick()
        Assert.True(frm.txtDetails.Visible And frm.mnu2AllowEditing.Checked)
        Assert.Equal("", Row(frm.lstDetails, "JobTitle"))
        Assert.Null(Row(frm.lstDetails, "Spouse"))
        frm.mnuShowAll.PerformClick()
        Assert.True(frm.mnuList2ShowAll.Checked)
        Assert.Equal("", Row(frm.lstDetails, "Spouse"))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub DisplayOptionsHideRowAndSetDefaults()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        c.JobTitle = "Boss" : c.Save()
        Dim frm As frmProfile = Open(c, False)
        Assert.Equal("Boss", Row(frm.lstDetails, "JobTitle"))
        ' The handler runs while frmOptions is open, unchecking Job Title and toggling the
        ' default-editable box before the dialog returns.
        WhenShown(Of frmOptions)(Sub(f)
                                     For Each lvi As ListViewItem In f.lstDetails.Items
                                         If lvi.Text = "Job Title" Then lvi.Checked = False
                                     Next
                                     ' A click, as Mono raises CheckStateChanged for a click but not for Checked set by code.
                                     Click(f.cbDefaultAllowEditable)
                                 End Sub)
        frm.mnuOptions.PerformClick()
        ' The hidden flag is stored under the row's display name, "Job Title" with a space, not
        ' under the key JobTitle.
        Assert.Equal("1", AdoGetFirstField("SELECT OPT_VALUE FROM OPTIONS WHERE OPT_NAME='Job Title'"))
        Assert.True(frm.mnuAllowEditing.Checked And frm.txtDetails.Visible)
        Assert.Null(Row(frm.lstDetails, "JobTitle"))
        ' A company's default is read and set by its own bit while a person is selected.
        Assert.True(GetBoolContactOption("DefaultAllowEditing", True))
        SetBoolContactOption("DefaultAllowEditing", False, True)
        Assert.Equal("3", GetOption("DefaultAllowEditing"))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub FullDetailsKeepsCompanyFiledUnderItsName()
        Fresh()
        Dim co As Contact = NewContact("", "", "Acme")
        ' FileAs is set to a wrong value first, so the test shows that viewing full details
        ' refiles the company under its company name.
        co.FileAs = "Old" : co.Save()
        Dim frm As frmProfile = Open(co)
        frm.mnuViewDetails.PerformClick()
        Assert.Equal("Acme", Reload(co).FileAs)
        ' A company's name label reads Company followed by its name in single quotes.
        Assert.Equal("Company 'Acme'", frm.lblName.Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub SendMailOpensMailto()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        c.Email1Address = "ann@example.org" : c.Save()
        Dim frm As frmProfile = Open(c)
        ' Stdout captures what the click writes, so the mailto target built from Email1Address
        ' shows up as a printed "open" line.
        Assert.Equal("open mailto:ann@example.org", Stdout(Sub() frm.mnuSendMail.PerformClick()))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub StockExchangePageOfSymbolFeature()
        Fresh()
        Dim co As Contact = NewContact("", "", "Acme")
        Dim frm As frmProfile = Open(co)
        frm.tabPane.SelectedIndex = 1
        ' The feature with CP_DETAIL_ID 2 already exists for the company when its profile opens;
        ' its CP_ID is the row key.
        Pick(frm, frm.lstProfile, AdoGetFirstField("SELECT CP_ID FROM CONTACT_PROFILES WHERE CP_DETAIL_ID=2 AND CP_CONTACT_ID=" & co.Oid).ToString())
        frm.txtDetails2.Text = "ACME"
        frm.tabPane.SelectedIndex = 0
        ' LostFocus is raised by hand so the typed symbol is stored before mnuStockExchange builds
        ' its address from it.
        Raise(frm, "txtDetails2_LostFocus", frm.txtDetails2)
        Assert.Equal("open http://finance.yahoo.com/q?s=ACME", Stdout(Sub() frm.mnuStockExchange.PerformClick()))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub LinksOpenListsAndRecount()
        Fresh()
        Dim co As Contact = NewContact("", "", "Acme")
        Dim frm As frmProfile = Open(co)
        ' The label is recounted after the notes screen closes: the note inserted straight into
        ' the table shows as 1 only after the click.
        Assert.Equal("Notes: 0", frm.lblNote.Text)
        AdoUpdate("INSERT INTO CONTACT_NOTES(CN_ID, CN_CONTACT_ID, CN_SUBJECT, CN_DATE, CN_NOTE) VALUES(1, " & co.Oid & ", 'Met', '2024-01-01 00:00:00', 'x')")
        Dim iNotes As Integer = -1
        WhenShown(Of frmViewNotes)(Sub(f) iNotes = f.lstListNotes.Items.Count)
        Click(frm.lblNote)
        Assert.Equal(1, iNotes)
        Assert.Equal("Notes: 1", frm.lblNote.Text)
        ' The employee is added after the form opened; opening the employee list recounts it into
        ' the menu text.
        NewContact("Ann", "Lee", "Acme")
        Dim iEmps As Integer = -1
        WhenShown(Of frmViewEmployees)(Sub(f) iEmps = f.lstList.Items.Count)
        frm.mnuEmployees.PerformClick()
        Assert.Equal(1, iEmps)
        Assert.Equal("Employees: 1", frm.mnuEmployees.Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ClosingAfterDeleteSavesNothing()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        Dim frm As frmProfile = Open(c)
        frm.tabPane.SelectedIndex = 1
        frm.tabPane.SelectedIndex = 2
        ' Notes are typed on tab 2, yet with bSelItemDelete set, closing must write nothing back
        ' and must not recreate the deleted contact.
        frm.txtNotes.Text = "Gone"
        ' As btnDeleteProfile_Click leaves it once the contact is gone (its confirmation is a
        ' message box, so the test starts after it).
        c.Delete()
        bSelItemDelete = True
        frm.Close() : frm.Dispose()
        Assert.Equal(0, pOLA.Contacts.Items.Count)
    End Sub

    <Fact>
    Public Sub EditFeatureValuesByLookupAndDate()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        Dim frm As frmProfile = OpenWithCar(c)
        ' Detail 11 is the lookup, so a combo with the two group names appears in place of the
        ' text box.
        Pick(frm, frm.lstProfile, CP(c, 11))
        Assert.True(frm.cmbDetails2.Visible)
        Assert.Equal(2, frm.cmbDetails2.Items.Count)
        frm.cmbDetails2.SelectedIndex = 1
        ' Picking the date row stores the lookup value chosen before it, as the CONTACT_PROFILES
        ' check further down shows.
        Pick(frm, frm.lstProfile, CP(c, 12))
        Assert.True(frm.m_picker3.Visible)
        frm.m_picker3.Value = New Date(2020, 3, 4)
        Pick(frm, frm.lstProfile, CP(c, 13))
        ' The detail with a default value shows that value in the text box as soon as it is
        ' picked.
        Assert.Equal("www.example.org", frm.txtDetails2.Text)
        Assert.Equal("Volvo", AdoGetFirstField("SELECT CP_VALUE FROM CONTACT_PROFILES WHERE CP_ID=" & CP(c, 11)))
        Assert.Equal(New Date(2020, 3, 4), CDate(AdoGetFirstField("SELECT CP_VALUE FROM CONTACT_PROFILES WHERE CP_ID=" & CP(c, 12))))
        frm.Close() : frm.Dispose()
        ' On close, feature values are written into the contact's body as "Name = Value" lines.
        Assert.Contains("Make = Volvo", Reload(c).Body)
    End Sub

    <Fact>
    Public Sub NewAndEditFeatureKeepsItsSettings()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        Dim frm As frmProfile = Open(c)
        frm.tabPane.SelectedIndex = 1
        ' The feature is made with high importance and the link box set. The later edit only
        ' renames it, and the checks show CP_IMPORTANCE 2 and CP_URL 1 are kept.
        WhenShown(Of frmEditFeature)(Sub(f)
                                         f.txtName.Text = "Colour"
                                         Click(f.optImpHigh)
                                         Click(f.cbURL)
                                     End Sub)
        frm.mnuFeatureNew.PerformClick()
        Dim sID As String = AdoGetFirstField("SELECT CP_ID FROM CONTACT_PROFILES WHERE CP_NAME='Colour'").ToString()
        ' The new feature is selected in lstProfile, keyed by its CP_ID, and Follow Link is
        ' enabled because its link box is set.
        Assert.Equal(sID, GetSelectedLVIKey(frm.lstProfile))
        Assert.True(frm.mnuFollowLink.Enabled)
        WhenShown(Of frmEditFeature)(Sub(f) f.txtName.Text = "Color")
        frm.mnuFeatureEdit.PerformClick()
        Assert.Equal("Color", frm.lstProfile.Items(frm.lstProfile.SelectedIndices(0)).Text)
        Assert.Equal(2, CInt(AdoGetFirstField("SELECT CP_IMPORTANCE FROM CONTACT_PROFILES WHERE CP_ID=" & sID)))
        Assert.Equal(1, CInt(AdoGetFirstField("SELECT CP_URL FROM CONTACT_PROFILES WHERE CP_ID=" & sID)))
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub ApplyAndRemoveTemplate()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        ' Feature 1 has CP_DETAIL_ID 0, outside any template, so it outlives the template. The
        ' template's own rows are the ones counted by CP_DETAIL_ID>10.
        AdoUpdate("INSERT INTO CONTACT_PROFILES(CP_ID, CP_CONTACT_ID, CP_DETAIL_ID, CP_NAME, CP_VALUE) VALUES(1, " & c.Oid & ", 0, 'Colour', 'Red')")
        Dim frm As frmProfile = OpenWithCar(c)
        Dim sCount As String = "SELECT * FROM CONTACT_PROFILES WHERE CP_DETAIL_ID>10 AND CP_CONTACT_ID=" & c.Oid
        Assert.Equal(3, AdoGetRowCount(sCount))
        ' Applying the same template a second time adds no duplicate rows.
        frm.mnuTemplateAdd.PerformClick()
        Assert.Equal(3, AdoGetRowCount(sCount))
        Dim iRows As Integer = frm.lstProfile.Items.Count
        ' A feature outside the template, selected while the template goes, keeps the value typed.
        Pick(frm, frm.lstProfile, "1")
        frm.txtDetails2.Text = "Green"
        frm.mnuTemplateDel.PerformClick()
        Assert.Equal("Green", AdoGetFirstField("SELECT CP_VALUE FROM CONTACT_PROFILES WHERE CP_ID=1"))
        Assert.Equal(0, AdoGetRowCount(sCount))
        ' Removing the template also takes its three rows out of the list and leaves the rest.
        Assert.Equal(iRows - 3, frm.lstProfile.Items.Count)
        ' Renaming the template in frmEditTemplate refreshes the profile's template combo.
        WhenShown(Of frmEditTemplate)(Sub(f)
                                          f.cmbTemplate.SelectedIndex = f.cmbTemplate.FindStringExact("Car")
                                          f.txtName.Text = "Cars"
                                      End Sub)
        frm.mnuTemplateEdit.PerformClick()
        Assert.True(frm.cmbTemplate.FindStringExact("Cars") >= 0)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub FollowLinkAddsHttp()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        Dim frm As frmProfile = OpenWithCar(c)
        Pick(frm, frm.lstProfile, CP(c, 13))
        Assert.True(frm.cbLink.Checked)
        Assert.Equal("open http://www.example.org", Stdout(Sub() frm.mnuFollowLink.PerformClick()))
        Assert.Equal("http://www.example.org", frm.txtDetails2.Text)
        frm.Close() : frm.Dispose()
    End Sub

    <Fact>
    Public Sub NotesTabKeepsFeatureLines()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Lee", "")
        ' Body lines of the form "Name = Value" are feature lines. The Notes tab shows only the
        ' other text, so here it shows "Call back" and keeps "Size = 4" out of sight.
        c.Body = "Call back" & vbCrLf & "Size = 4" & vbCrLf : c.Save()
        Dim frm As frmProfile = Open(c)
        frm.tabPane.SelectedIndex = 2
        Assert.Equal("Call back" & vbCrLf, frm.txtNotes.Text)
        frm.txtNotes.Text = "Call Monday"
        ' Leaving the Notes tab saves the edited text and puts the feature lines back after it.
        frm.tabPane.SelectedIndex = 0
        Assert.Equal("Call Monday" & vbCrLf & "Size = 4" & vbCrLf, Reload(c).Body)
        frm.Close() : frm.Dispose()
    End Sub
End Class
