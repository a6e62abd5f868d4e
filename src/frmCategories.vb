Option Explicit On

Imports InTheHand.PocketOutlook

Public Class frmCategories

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' The selected contact (lSelItemOID); its Categories are written back when the form closes.
    ''' </summary>
    Private oContact As Contact = Nothing

    Private Sub frmCategories_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sName As String
        Dim sCats() As String
        Dim i As Integer

        Try
            lstCategories.Columns.Add("Category", CInt(lstCategories.Width * 9.1 / 10), HorizontalAlignment.Left)

            Me.BackColor = clrEditable3

            oContact = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)

            ' The contact's own categories come first, ticked and in their order (split on "," and
            ' trimmed, as modUtils reads them), then every other known category.
            sCats = Split(oContact.Categories, ",")
            For i = LBound(sCats) To UBound(sCats)
                AddCategory(Trim(sCats(i)), True)
            Next
            For Each sName In GetAvailableCategories("")
                AddCategory(sName, False)
            Next

        Catch ex As Exception
            MsgBox("Error loading categories screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the category to the list unless it is there already; bChecked ticks it.
    ''' </summary>
    Friend Sub AddCategory(ByVal sName As String, ByVal bChecked As Boolean)
        Dim item As ListViewItem

        If Len(sName) = 0 Then Exit Sub
        For Each item In lstCategories.Items
            If item.Text = sName Then
                If bChecked Then item.Checked = True
                Exit Sub
            End If
        Next
        item = lstCategories.Items.Add(sName)
        item.Checked = bChecked
    End Sub

    Private Sub frmCategories_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim item As ListViewItem
        Dim sCategories As String = ""

        Try
            If oContact Is Nothing Then Exit Sub

            ' Ticked names are joined with ", ", as SetCompanyCategoriesForAllContacts joins them.
            For Each item In lstCategories.Items
                If item.Checked Then
                    If Len(sCategories) > 0 Then sCategories = sCategories & ", "
                    sCategories = sCategories & item.Text
                End If
            Next
            oContact.Categories = sCategories
            oContact.Save()
            oContact.Dispose()
            oContact = Nothing

        Catch ex As Exception
            MsgBox("Error saving categories: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        Dim sNewCategory As String

        sNewCategory = Trim(InputBox("New category name:", "Smarty"))
        ' A comma would split the name into two categories once saved.
        AddCategory(Replace(sNewCategory, ",", ""), True)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub

End Class
