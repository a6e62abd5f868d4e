' Lists, adds, renames and deletes the personal groups of the current category sCurCategory, which
' are stored in PERSONAL_GROUPS; group memberships are stored in CONTACT_PGROUPS. RefreshForm
' fills the list box with MyList items sorted by name, and each item's ItemData holds the group
' ID. lChoice tracks the selected group's ID, and bUpdated marks an unsaved edit in the name box.
' SaveUpdatedData writes a pending rename before the selection changes, before a delete, when the
' name box loses focus and when the form closes, so the rename goes to the group lChoice still
' names.
Imports InTheHand.Data.Adoce

Partial Public Class frmEditGroups
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal bNewGroup As Boolean)
        MyBase.New()

        ' Stored so that the Load handler can open the add-group prompt once the list has been
        ' filled.
        bNewGroupMode = bNewGroup

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ResizeFormToFitScreen(Me)

    End Sub

    Private bNewGroupMode As Boolean = False

    ''' <summary>
    ''' Any change to txtGroupName.Text sets this flag through TextChanged, even a change made by
    ''' code. So each time the code sets the text, it clears the flag right after, and that text is
    ''' not saved as an edit.
    ''' </summary>
    Private bUpdated As Boolean = False
    ''' <summary>
    ''' ID of the group shown in the name box. It is 0 until a group is chosen.
    ''' </summary>
    Private lChoice As Int32 = 0

#Region " Main Form Screen "

    Private Sub btnDelGroup_Click()
        Try

            Dim bCancel As Boolean

            ' Saving first writes a pending rename while lChoice and the selection still point at
            ' the edited group.
            SaveUpdatedData()

            If lstGroups.SelectedIndex < 0 Then Exit Sub

            Dim lCnt As Int32
            Dim sMsg As String
            Dim sStr As String
            sStr = "SELECT * FROM CONTACT_PGROUPS WHERE CPG_GROUP_ID=" & lChoice
            ' The count is used only to warn the user how many contacts belong to the group.
            lCnt = AdoGetRowCount(sStr)
            If lCnt <> 0 Then
                sMsg = "Group '" & txtGroupName.Text & "' is used by " & lCnt & " contacts. Are you sure you want to delete it?"
            Else
                sMsg = "Are you sure you want to delete group '" & txtGroupName.Text & "'?"
            End If
            bCancel = Not ShowConfirm(sMsg)
            If bCancel = False Then
                ' Memberships are deleted before the group row itself.
                sStr = "DELETE FROM CONTACT_PGROUPS WHERE CPG_GROUP_ID=" & lChoice
                AdoUpdate(sStr)
                sStr = "DELETE FROM PERSONAL_GROUPS WHERE PG_ID=" & lChoice
                AdoUpdate(sStr)
                lstGroups.Items.RemoveAt(lstGroups.SelectedIndex)
                txtGroupName.Text = ""
                bUpdated = False
            End If

        Catch ex As Exception
            MsgBox("Error deleting group: " & ex.Message)
        End Try
    End Sub

    Private Sub btnAddGroup_Click()
        Try
            Dim rs As Recordset

            Dim sNewGroup As String
            sNewGroup = InputBox("New group name:", "Smarty")
            ' Returns at once if the prompt comes back empty.
            If Len(sNewGroup) = 0 Then Exit Sub
            ' Single quotes become double-quote characters so the name can sit inside single
            ' quotes in the SQL, which turns O'Neil into O"Neil.
            sNewGroup = Replace(sNewGroup, "'", """")
            bUpdated = False
            Dim sStr As String
            sStr = "SELECT * FROM PERSONAL_GROUPS WHERE PG_NAME = '" & sNewGroup & "' and PG_CATEGORY = '" & sCurCategory & "'"
            rs = AdoSelectDyn(sStr)
            ' The duplicate check covers only the current category, so the same name may exist in
            ' another category.
            If Not rs.EOF Then
                ShowError("Duplicate group name!")
                rs.Close()
                Exit Sub
            End If

            Dim id As Integer
            Dim item As MyList
            lChoice = AdoGetID("PERSONAL_GROUPS")
            ' The recordset from the duplicate check, which is empty here, is reused to insert the
            ' new row under the ID from AdoGetID.
            With rs
                .AddNew()
                .Fields("PG_ID").Value = lChoice
                .Fields("PG_CATEGORY").Value = sCurCategory
                .Fields("PG_NAME").Value = sNewGroup
                .Update()
            End With
            rs.Close()
            rs = Nothing
            item = New MyList(sNewGroup, lChoice)
            id = lstGroups.Items.Add(item)
            ' Setting SelectedIndex raises SelectedIndexChanged, and that handler loads the new
            ' name and ID into the editor.
            lstGroups.SelectedIndex = id
            item = Nothing

        Catch ex As Exception
            MsgBox("Error adding group: " & ex.Message)
        End Try
    End Sub

    Private Sub RefreshForm()
        lblGroups.Text = sCurCategory & " Groups:"
        lstGroups.Items.Clear()

        Dim hsGroups As Hashtable
        ' Names are the Hashtable keys, which makes them unique, and sorting them gives an
        ' alphabetical list.
        hsGroups = ReadGroupNameVals(sCurCategory)
        Dim arrNames As New ArrayList
        arrNames.AddRange(hsGroups.Keys)
        arrNames.Sort()
        Dim en As IEnumerator
        Dim sName As String
        Dim lID As Int32
        Dim id As Integer
        Dim item As MyList
        en = arrNames.GetEnumerator
        While en.MoveNext
            sName = en.Current
            lID = hsGroups(sName)
            item = New MyList(sName, lID)
            id = lstGroups.Items.Add(item)
            ' Reselects the group that was chosen before the refresh.
            If lChoice = lID Then lstGroups.SelectedIndex = id
        End While

        ' If no item matched lChoice, the first group is loaded directly, for example on first
        ' load, when lChoice is 0.
        If lstGroups.SelectedIndex < 0 And lstGroups.Items.Count > 0 Then
            lstGroups.SelectedIndex = 0
            item = lstGroups.Items(lstGroups.SelectedIndex)
            txtGroupName.Text = item.Name
            lChoice = item.ItemData
            bUpdated = False
        End If
        item = Nothing

    End Sub

    Private Sub frmEditGroups_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            bUpdated = False
            lChoice = 0
            Me.BackColor = clrEditable3
            RefreshForm()
            If bNewGroupMode = True Then btnAddGroup_Click()
        Catch ex As Exception
            MsgBox("Error loading groups screen: " & ex.Message)
        End Try
    End Sub

    Private Sub frmEditGroups_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Moving focus to the list fires the name box's LostFocus handler, and that handler
            ' also saves.
            lstGroups.Focus()
            SaveUpdatedData()
        Catch ex As Exception
            MsgBox("Error closing groups screen: " & ex.Message)
        End Try
    End Sub

    Private Sub SaveUpdatedData()
        ' The flag is cleared before the checks below, so an empty name, or an edit made with no
        ' selection, is dropped rather than kept for the next save.
        If bUpdated = False Then Exit Sub

        txtGroupName.Text = Replace(txtGroupName.Text, "'", """")

        bUpdated = False
        If lstGroups.SelectedIndex < 0 Then Exit Sub
        ' An empty name is not saved, and the old name stays in the database.
        If txtGroupName.Text = "" Then

            Exit Sub

        End If

        Dim lCnt As Int32
        Dim sStr As String
        Dim rs As Recordset
        Dim itemi As MyList

        ' As in the add check, only a group of the same category counts as a duplicate.
        sStr = "SELECT * FROM PERSONAL_GROUPS WHERE PG_NAME = '" & txtGroupName.Text & "' and PG_CATEGORY = '" & Replace(sCurCategory, "'", "''") & "'"
        lCnt = modAdoDb.AdoGetRowCount(sStr)
        ' On a duplicate, the name box is restored from the selected list item and the edit is
        ' dropped.
        If lCnt <> 0 Then
            ShowError("Duplicate group name!")
            itemi = lstGroups.Items(lstGroups.SelectedIndex)
            txtGroupName.Text = itemi.Name
            bUpdated = False
            Exit Sub
        End If

        ' Updates the row of the group named by lChoice, not the row from the duplicate check.
        sStr = "SELECT * FROM PERSONAL_GROUPS WHERE PG_ID=" & lChoice
        rs = AdoSelectDyn(sStr)
        If Not rs.EOF Then
            rs.Fields("PG_NAME").Value = txtGroupName.Text
            rs.Update()
            Dim i As Integer
            ' Finds the list item with the same ID and replaces it with a new MyList so the list
            ' shows the new name.
            For i = 0 To lstGroups.Items.Count - 1
                itemi = lstGroups.Items(i)
                If itemi.ItemData = lChoice Then
                    Dim itemr As MyList
                    itemr = New MyList(txtGroupName.Text, itemi.ItemData)
                    lstGroups.Items(i) = itemr
                    itemr = Nothing
                    Exit For
                End If
            Next
        End If
        rs.Close()
        rs = Nothing
        itemi = Nothing
    End Sub

    Private Sub txtGroupName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGroupName.TextChanged
        bUpdated = True
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        btnAddGroup_Click()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        btnDelGroup_Click()
    End Sub

    Private Sub lstGroups_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGroups.SelectedIndexChanged
        Try
            ' When RequestProcessesStop returns True, the handler neither saves nor loads
            ' anything.
            If RequestProcessesStop() = True Then Exit Sub
            SaveUpdatedData()
            Dim item As MyList
            ' A SelectedIndex of -1 leaves the editor and lChoice unchanged.
            If lstGroups.SelectedIndex >= 0 Then
                item = lstGroups.SelectedItem
                txtGroupName.Text = item.Name
                lChoice = item.ItemData
                bUpdated = False
            End If
            item = Nothing
        Catch ex As Exception
            MsgBox("Error selecting group: " & ex.Message)
        End Try
    End Sub

    Private Sub txtGroupName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGroupName.LostFocus
        Try
            ' DisableSIP is called when the name box is left, and EnableSIP when it is entered.
            DisableSIP(sipObj)
            SaveUpdatedData()
        Catch ex As Exception
            MsgBox("Error saving data: " & ex.Message)
        End Try
    End Sub
    Private Sub mnuListAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListAdd.Click
        btnAddGroup_Click()
    End Sub
    Private Sub mnuListDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListDelete.Click
        btnDelGroup_Click()
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        btnAddGroup_Click()
    End Sub

    Private Sub txtGroupName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGroupName.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' Help is looked up by the form's caption.
        ShowHelp(Me.Text, "")
    End Sub

#End Region

End Class
