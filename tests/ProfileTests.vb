Imports System.Reflection
Imports InTheHand.PocketOutlook

' Jobs 30-44: the profile screen (frmProfile) of a company or a person.
Public Class ProfileTests
    Private Shared Function NewContact(ByVal sFirst As String, ByVal sLast As String, ByVal sCompany As String) As Contact
        Dim c As Contact = pOLA.CreateContact()
        c.FirstName = sFirst : c.LastName = sLast : c.CompanyName = sCompany
        c.FileAs = IIf(sFirst & sLast = "", sCompany, sLast & ", " & sFirst)
        c.Save()
        Return c
    End Function

    ' Opens the profile of c as frmMain's btnViewProfile does; bNew opens it editable.
    Private Shared Function Open(ByVal c As Contact, Optional ByVal iTab As Integer = -1, Optional ByVal bNew As Boolean = True) As frmProfile
        lSelItemOID = c.Oid
        bSelItemCompany = (c.FirstName & c.LastName = "")
        bSelItemNew = bNew
        bSelItemDelete = False
        Dim frm As New frmProfile(iTab)
        frm.Show()
        Return frm
    End Function

    Private Shared Sub Invoke(ByVal frm As frmProfile, ByVal sName As String)
        GetType(frmProfile).GetMethod(sName, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, Nothing)
    End Sub

    ' Clicks the row with key sKey in lst (its ItemActivate follows a click).
    Private Shared Sub Pick(ByVal frm As frmProfile, ByVal lst As ListView, ByVal sKey As String)
        For Each lvi As ListViewItem In lst.Items
            lvi.Selected = (lvi.SubItems(lst.Columns.Count - 1).Text = sKey)
        Next
        GetType(frmProfile).GetMethod(IIf(lst Is frm.lstDetails, "lstDetails", "lstProfile") & "_ItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, New Object() {lst, EventArgs.Empty})
    End Sub

    Private Shared Function Row(ByVal lst As ListView, ByVal sKey As String) As String
        Dim lvi As ListViewItem = GetListViewItem(lst, sKey)
        If lvi Is Nothing Then Return Nothing
        Return lvi.SubItems(1).Text
    End Function

    Private Shared Function Reload(ByVal c As Contact) As Contact
        Return pOLA.GetItemFromOid(c.Oid, ItemType.Contact)
    End Function

    <Fact>
    Public Sub EditNamesAndBirthday()
        Fresh()
        Dim c As Contact = NewContact("Ann", "Noname", "")
        Dim frm As frmProfile = Open(c)
        Pick(frm, frm.lstDetails, "FirstName")
        frm.txtDetails.Text = "Anna Maria Berg"
        Pick(frm, frm.lstDetails, "Birthday")
        Assert.True(frm.m_picker2.Visible)
        frm.m_picker2.Value = New Date(1980, 5, 17)
        Pick(frm, frm.lstDetails, "JobTitle")
        frm.Close() : frm.Dispose()
        c = Reload(c)
        Assert.Equal("Anna Maria", c.FirstName)
        Assert.Equal("Berg", c.LastName)
        Assert.Equal("Berg, Anna Maria", c.FileAs)
        Assert.Equal(New Date(1980, 5, 17), c.Birthday)
    End Sub

    <Fact>
    Public Sub EditCompanyNameParentAndGroup()
        Fresh()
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
        frm.cmbDetails.SelectedIndex = 1
        Assert.Equal("Key accounts", Row(frm.lstDetails, "PersonalGroup"))
        Pick(frm, frm.lstDetails, "BusinessTelephoneNumber")
        frm.Close() : frm.Dispose()
        Assert.Equal("Acme Ltd", Reload(co).FileAs)
        Assert.Equal("Acme Ltd", Reload(emp).CompanyName)
        Dim hold As Contact = pOLA.Contacts.Items.Find("[CompanyName] = ""Holding""")
        Assert.Equal(hold.Oid, CInt(AdoGetFirstField("SELECT CCO_PARENT_ID FROM CHILD_COMPANIES WHERE CCO_COMPANY_ID=" & co.Oid)))
        Assert.Equal(7, GetContactGroup(co.Oid, "Business"))
        Assert.Equal(7, GetContactGroup(emp.Oid, "Business"))
    End Sub
End Class
