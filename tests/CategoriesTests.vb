Imports InTheHand.PocketOutlook

Public Class CategoriesTests
    <Fact>
    Public Sub TickedCategoryIsSavedAndPassedToEmployees()
        Fresh()
        Dim oCo As Contact = pOLA.CreateContact()
        oCo.CompanyName = "Categories Test Co" : oCo.FirstName = "" : oCo.LastName = "" : oCo.Categories = "Business"
        oCo.Save()
        Dim oEmp As Contact = pOLA.CreateContact()
        oEmp.CompanyName = "Categories Test Co" : oEmp.FirstName = "Ann" : oEmp.LastName = "Lee" : oEmp.Categories = "Personal"
        oEmp.Save()
        Dim lEmpOID As Integer = oEmp.Oid
        lSelItemOID = oCo.Oid

        ' Tick a new category as the New menu does, then close: the Closing handler saves it.
        Dim frm As New frmCategories
        frm.Show()
        frm.AddCategory("VIP", True)
        frm.Close()
        frm.Dispose()

        ' As frmProfile.5 does after the dialog: reload the company and pass its categories on.
        oCo = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
        Assert.Equal("Business, VIP", oCo.Categories)
        SetCompanyCategoriesForAllContacts(oCo.CompanyName, oCo.Categories)
        oEmp = pOLA.GetItemFromOid(lEmpOID, ItemType.Contact)
        Assert.Equal("Personal, Business, VIP", oEmp.Categories)
    End Sub
End Class
