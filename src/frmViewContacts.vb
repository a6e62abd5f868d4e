' Shows the contacts linked to one parent record through a link table, and lets the user link an
' existing contact, create and link a new Pocket Outlook contact, remove a link, open a contact's
' profile, and edit a per-link note. The caller sets the public table, column, SQL and
' parent-value fields before the form loads; Load builds the columns and QueryRS fills the list.
' Every action calls SaveAsNeeded first, so a pending note edit is written to the row for the
' current lContactID before that id changes. lSavedOID is a stack that keeps the shared
' lSelItemOID across nested profile dialogs; QueryRS pushes a slot and Closing pops it.
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports Microsoft.WindowsCE.Forms
Imports System.ComponentModel
Imports System.Drawing.Color

Imports InTheHand.Data.Adoce

Public Class frmViewContacts

    ''' <summary>
    ''' Set by the caller before loading: these names are joined directly into SQL text, and
    ''' sContactSQL is the query handed to PopulateContactsList.
    ''' </summary>
    Public sContactSQL As String
    Public sContactTable As String
    Public sContactFldID As String
    Public sContactFldPK As String
    ''' <summary>
    ''' An empty value means the link table has no note column, so RefreshForm disables txtNote and
    ''' both SaveAsNeeded and the selection handler skip all note reads and writes.
    ''' </summary>
    Public sContactFldNote As String
    Public sContactFldParent As String
    ''' <summary>
    ''' Parent key value, written into every new link row and used to filter every link-row update
    ''' and delete.
    ''' </summary>
    Public lContactValParent As Integer

    ''' <summary>
    ''' True when the note text has changed since it was last loaded or saved. TextChanged sets it,
    ''' and loads and saves clear it.
    ''' </summary>
    Dim bUpdated As Boolean
    Dim bInited As Boolean
    ''' <summary>
    ''' Key of the selected contact, read from the hidden ID column; 0 when the list has been
    ''' emptied by a delete.
    ''' </summary>
    Dim lContactID As Integer
    ''' <summary>
    ''' Top index of the lSavedOID stack. Load resets it to 0, so the first QueryRS uses slot 1,
    ''' growing the array to two elements, and later pushes go one slot higher.
    ''' </summary>
    Dim iSaved As Integer
    Dim lSavedOID() As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' Fills the list, reselects lContactID and pushes a fresh zeroed slot for this form. With an
    ''' empty list the chooser opens straight away, so the user can link a contact at once.
    ''' </summary>
    Sub QueryRS()
        PopulateContactsList(lstList, sContactSQL, sContactFldID, sContactTable, sContactFldPK)
        SetListViewSelection(lstList, CStr(lContactID))

        bUpdated = False
        bInited = True

        iSaved += 1
        ReDim Preserve lSavedOID(iSaved)
        lSavedOID(iSaved) = 0

        If lstList.Items.Count = 0 Then btnAddContact_Click()
    End Sub

    ''' <summary>
    ''' Shows the chooser modally, reads the picked id from the shared iChosenID, and inserts a link
    ''' row unless that id is already in the list or is zero, which is treated as nothing picked.
    ''' </summary>
    Private Sub btnAddContact_Click()
        Dim hActive As IntPtr
        Dim frmChooseContacts As frmChooseContacts
        Dim iResult As Integer
        Dim iRow As Integer
        Dim iContactID As Integer
        Dim bAlreadyHasIt As Boolean
        Dim iID As Integer
        Dim sSQL As String

        Try

            If RequestProcessesStop() Then Exit Sub

            SaveAsNeeded()

            ' The active window is captured before the dialog and restored afterwards, so this
            ' form returns to the foreground.
            hActive = clsSysAPI.GetActiveWindow()

            frmChooseContacts = New frmChooseContacts
            frmChooseContacts.ShowDialog()

            iContactID = iChosenID

            bAlreadyHasIt = False
            ' The duplicate check reads the last column, the zero-width ID column, of every row.
            For iRow = 0 To lstList.Items.Count - 1
                If CInt(lstList.Items(iRow).SubItems(lstList.Columns.Count - 1).Text) = iContactID Then
                    bAlreadyHasIt = True
                    Exit For
                End If
            Next iRow
            If bAlreadyHasIt = False And iContactID <> 0 Then
                ' AdoGetID supplies the new primary key for the link row.
                iID = AdoGetID(sContactTable)
                sSQL = "INSERT INTO " & sContactTable & _
                        "(" & sContactFldPK & ", " & sContactFldParent & ", " & _
                        sContactFldID & ") VALUES (" & CStr(iID) & ", " & _
                        CStr(lContactValParent) & ", " & CStr(iContactID) & ")"
                Call AdoUpdate(sSQL)
            End If

            frmChooseContacts.Dispose()
            frmChooseContacts = Nothing

            iResult = clsSysAPI.SetForegroundWindow(hActive)
            clsSysAPI.SetActiveWindow(hActive)
            ' Reloads the list and reselects the previous lContactID, not the contact just added.
            PopulateContactsList(lstList, sContactSQL, sContactFldID, sContactTable, sContactFldPK)
            SetListViewSelection(lstList, CStr(lContactID))
        Catch ex As Exception
            MsgBox("Error adding contact: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Removes only the link row for the parent and lContactID, not the Outlook contact itself.
    ''' lContactID matches the selection because the selection handler sets it.
    ''' </summary>
    Private Sub btnDeleteContact_Click()
        Dim sSQL As String, sMsg As String

        Try

            If RequestProcessesStop() Then Exit Sub

            If lstList.SelectedIndices.Count = 0 Then Exit Sub

            SaveAsNeeded()

            sMsg = "Are you sure you want to remove link to contact '" & GetSelectedLVI(lstList).Text & "'?"
            If ShowConfirm(sMsg) = True Then
                sSQL = "DELETE FROM " & sContactTable & _
                       " WHERE " & sContactFldParent & "=" & CStr(lContactValParent) & _
                       " And " & sContactFldID & "=" & CStr(lContactID)
                Call AdoUpdate(sSQL)
                ' Clearing the text fires TextChanged, so bUpdated is reset next; otherwise a
                ' later SaveAsNeeded would try to write to the deleted row.
                txtNote.Text = ""
                bUpdated = False
                lstList.Items.RemoveAt(lstList.SelectedIndices(0))

                'Select another one, if available
                If lstList.Items.Count <> 0 Then
                    ' Selecting the first item fires SelectedIndexChanged, which loads that
                    ' contact's id and note; when nothing is left, lContactID falls back to 0.
                    lstList.Items(0).Selected = True
                Else
                    lContactID = 0
                End If
            End If
        Catch ex As Exception
            MsgBox("Error deleting contact: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an Outlook contact with placeholder names, saves it to get its Oid, links it, then
    ''' opens its profile through btnViewContact_Click.
    ''' </summary>
    Private Sub btnNewContact_Click()
        Dim iID As Integer
        Dim sSQL As String
        Dim con As InTheHand.PocketOutlook.Contact

        Try

            If RequestProcessesStop() Then Exit Sub

            SaveAsNeeded()

            ' A failure here exits before any link row is inserted, and Finally disposes the
            ' contact either way.
            Try
                con = pOLA.CreateContact()
                con.FirstName = "Noname"
                con.LastName = "Noname"
                ' The contact gets the current category filter unless that filter is one of the
                ' two pseudo-categories, which give no category.
                If sCurCategory <> "<All Categories>" And sCurCategory <> "<No Category>" Then
                    con.Categories = sCurCategory
                Else
                    con.Categories = ""
                End If
                con.Save()
                lContactID = con.Oid
            Catch ex As Exception
                MsgBox("Error creating contact: " & ex.Message)
                Exit Sub
            Finally
                If Not con Is Nothing Then
                    con.Dispose()
                End If
                con = Nothing
            End Try

            iID = AdoGetID(sContactTable)
            sSQL = "INSERT INTO " & sContactTable & _
                    "(" & sContactFldPK & ", " & sContactFldParent & ", " & _
                    sContactFldID & ") VALUES (" & CStr(iID) & ", " & _
                    CStr(lContactValParent) & ", " & CStr(lContactID) & ")"
            Call AdoUpdate(sSQL)
            Call PopulateContactsList(lstList, sContactSQL, sContactFldID, sContactTable, sContactFldPK)
            SetListViewSelection(lstList, CStr(lContactID))

            bSelItemNew = True
            btnViewContact_Click()

        Catch ex As Exception
            MsgBox("Error creating contact: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the shared lSelItemOID in this form's slot, points it at the selected contact, and
    ''' opens frmProfile modally. It then restores the stored value and recomputes bSelItemCompany
    ''' for it, so an outer profile screen gets back its own contact state.
    ''' </summary>
    Private Sub btnViewContact_Click()
        Dim hActive As IntPtr
        Dim iResult As Integer, frmProfile As frmProfile
        Dim con As InTheHand.PocketOutlook.Contact

        Try

            If RequestProcessesStop() Then Exit Sub

            If lstList.SelectedIndices.Count = 0 Then Exit Sub

            SaveAsNeeded()

            lSavedOID(iSaved) = lSelItemOID
            lSelItemOID = CInt(GetSelectedLVIKey(lstList))
            bSelItemCompany = False
            hActive = clsSysAPI.GetActiveWindow()
            Cursor.Current = Cursors.WaitCursor
            frmProfile = New frmProfile
            Cursor.Current = Cursors.Default
            frmProfile.ShowDialog()
            frmProfile.Dispose()
            frmProfile = Nothing
            iResult = clsSysAPI.SetForegroundWindow(hActive)
            clsSysAPI.SetActiveWindow(hActive)
            lSelItemOID = lSavedOID(iSaved)

            con = Nothing
            Try
                ' A restored value of 0 means no outer contact, and bSelItemCompany stays False.
                If lSelItemOID <> 0 Then
                    con = CType(pOLA.GetItemFromOid(lSelItemOID, InTheHand.PocketOutlook.ItemType.Contact), InTheHand.PocketOutlook.Contact)
                    bSelItemCompany = CBool(IsCompany(con))
                End If
            Catch ex As Exception
                MsgBox("Error finding contact " & CStr(lSelItemOID) & ": " & ex.Message)
            Finally
                If Not con Is Nothing Then
                    con.Dispose()
                End If
                con = Nothing
            End Try

            Call PopulateContactsList(lstList, sContactSQL, sContactFldID, sContactTable, sContactFldPK)
            SetListViewSelection(lstList, CStr(lContactID))

        Catch ex As Exception
            ' Any failure while showing the contact deletes the link row for lContactID.
            Dim sSQL As String
            MsgBox("Error showing contact " & CStr(lContactID) & ": " & ex.Message)
            sSQL = _
                "DELETE FROM " & sContactTable & _
                " WHERE " & sContactFldParent & "=" & CStr(lContactValParent) & _
                " And " & sContactFldID & "=" & CStr(lContactID)
            AdoUpdate(sSQL)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the note, enables it only when a note column exists, and reloads the list only once
    ''' QueryRS has run.
    ''' </summary>
    Private Sub RefreshForm()
        txtNote.Text = ""
        If sContactFldNote <> "" Then
            txtNote.Enabled = True
        Else
            txtNote.Enabled = False
        End If
        bUpdated = False
        If bInited Then
            PopulateContactsList(lstList, sContactSQL, sContactFldID, sContactTable, sContactFldPK)
            SetListViewSelection(lstList, CStr(lContactID))
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled if RequestProcessesStop returns True. Otherwise the pending note is
    ''' saved and this form's stack slot is popped.
    ''' </summary>
    Private Sub frmViewContacts_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        Try
            'If screen is closed by someone else (close event), request processes to stop

            If RequestProcessesStop() Then
                e.Cancel = True
                Exit Sub
            End If
            lstList.Focus()
            Call SaveAsNeeded()

            ' The guard keeps iSaved from going below zero.
            If iSaved > 0 Then
                iSaved = iSaved - 1
                ReDim Preserve lSavedOID(iSaved)
            End If

            bInited = False

        Catch ex As Exception
            MsgBox("Error closing contacts screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Column widths are fractions of the list width: at 240 pixels First is 72, Last is CInt(74.4)
    ''' = 74 and Company is 84. The ID column has width 0, which hides the key that
    ''' GetSelectedLVIKey and the duplicate check read.
    ''' </summary>
    Private Sub frmViewContacts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With lstList
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons

                .FullRowSelect = True
                .Columns.Add(New ColHeader("First", CInt(.Width * 3 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Last", CInt(.Width * 3.1 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Company", CInt(.Width * 3.5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            Me.BackColor = clrEditable3

            ' Resetting these before QueryRS puts the first stack push at slot 1.
            bUpdated = False
            bInited = False
            iSaved = 0

            Call QueryRS()
        Catch ex As Exception
            MsgBox("Error loading contacts screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless the note changed. It writes txtNote into the first link row matching
    ''' lContactID and the parent, and does nothing if there is no such row.
    ''' </summary>
    Private Sub SaveAsNeeded()
        Dim rsText As Recordset, sSQL As String

        If bUpdated = False Then Exit Sub
        ' The flag is cleared before the write, so if the write throws, later calls do not retry
        ' that edit.
        bUpdated = False

        If sContactFldNote <> "" Then
            sSQL = _
                "SELECT * FROM " & sContactTable & _
                " WHERE " & sContactFldID & "=" & CStr(lContactID) & _
                " AND " & sContactFldParent & "=" & CStr(lContactValParent)
            rsText = AdoSelectDyn(sSQL)
            If Not rsText.EOF Then
                rsText.Fields(sContactFldNote).Value = txtNote.Text
                rsText.Update()
            End If
            rsText.Close()
            rsText = Nothing
        End If
    End Sub

    Sub ResetInited()
        bInited = False
    End Sub

    Private Sub txtNote_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.TextChanged
        bUpdated = True
    End Sub

    ''' <summary>
    ''' Menu and list-menu handlers forward to the shared routines, so both paths behave the same.
    ''' </summary>
    Private Sub mnuView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuView.Click
        btnViewContact_Click()
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        btnAddContact_Click()
    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        btnNewContact_Click()
    End Sub

    Private Sub mnuRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemove.Click
        btnDeleteContact_Click()
    End Sub

    ''' <summary>
    ''' The pending note is saved before lContactID is replaced, so the edit goes to the previously
    ''' selected contact.
    ''' </summary>
    Private Sub lstList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged
        Dim rs As Recordset, sSQL As String

        Try

            If lstList.SelectedIndices.Count = 0 Then Exit Sub

            If RequestProcessesStop() Then Exit Sub

            SaveAsNeeded()

            Me.lContactID = CInt(GetSelectedLVIKey(lstList))

            If sContactFldNote = "" Then Exit Sub

            sSQL = _
                "SELECT * FROM " & sContactTable & _
                " WHERE " & sContactFldID & "=" & CStr(lContactID) & _
                " AND " & sContactFldParent & "=" & CStr(lContactValParent)
            rs = AdoSelect(sSQL)
            ' A missing row or a null note both give an empty note.
            If Not rs.EOF AndAlso Not IsDBNull(rs.Fields(sContactFldNote).Value) Then
                txtNote.Text = CStr(rs.Fields(sContactFldNote).Value)
            Else
                txtNote.Text = ""
            End If
            ' All the note text is selected, so typing replaces it.
            txtNote.SelectionStart = 0
            txtNote.SelectionLength = Len(txtNote.Text)
            txtNote.Focus()
            rs.Close()
            rs = Nothing

            ' Setting txtNote.Text fired TextChanged, so the flag is cleared to keep the freshly
            ' loaded note from counting as an edit.
            bUpdated = False

        Catch ex As Exception
            MsgBox("Error selecting contact: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the input panel opened in GotFocus and saves any edit.
    ''' </summary>
    Private Sub txtNote_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.LostFocus
        Try
            DisableSIP(sipObj)
            Call SaveAsNeeded()
        Catch ex As Exception
            MsgBox("Error saving note: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuListView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListView.Click
        btnViewContact_Click()
    End Sub

    Private Sub mnuListAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListAdd.Click
        btnAddContact_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        btnNewContact_Click()
    End Sub

    Private Sub mnuListRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListRemove.Click
        btnDeleteContact_Click()
    End Sub

    Private Sub lstList_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.ItemActivate
        btnViewContact_Click()
    End Sub

    Private Sub lstList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstList.ColumnClick
        SortListOnColumn(lstList, e.Column)
    End Sub

    Private Sub txtNote_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNote.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub

End Class
