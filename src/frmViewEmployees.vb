' A form that lists the contacts whose company name matches one company contact, and lets the user
' link an existing contact, create a new one, unlink one, or open one in the profile form. On
' entry, the global lSelItemOID must point at the company contact. InitForm reads that contact's
' name and categories, and every action then repopulates the list by that name and reselects the
' row keyed by lContactID. The global OID is pushed onto lSavedOID while a profile is open and
' restored afterwards. InitForm pushes one slot, and Closing pops it.
Option Strict Off
Option Explicit On

Imports InTheHand.PocketOutlook

Public Class frmViewEmployees

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ResizeFormToFitScreen(Me)
    End Sub

    ' variables local to given form
    Private sCompanyName As String
    ''' <summary>
    ''' Categories of the company contact, copied onto contacts that are linked or created here.
    ''' </summary>
    Private sCompanyCats As String
    ''' <summary>
    ''' Stays False until InitForm has filled the list, so RefreshForm does nothing before then or
    ''' after closing.
    ''' </summary>
    Private bInited As Boolean

    ''' <summary>
    ''' OID of the selected employee, taken from the hidden ID column; 0 when nothing is selected or
    ''' the list was emptied by a removal.
    ''' </summary>
    Private lContactID As Integer

    ''' <summary>
    ''' Index of the top slot of lSavedOID. Load sets it to 0, and InitForm then raises it to 1, so
    ''' the array holds indices 0..1 and slot 1 is in use.
    ''' </summary>
    Private iSaved As Integer       ' count of saved OIDs
    Private lSavedOID() As Integer ' stack of past values of lSelItemOID

    ''' <summary>
    ''' Must run after lSelItemOID is set to the company contact, because the company name read here
    ''' is the filter for the whole list.
    ''' </summary>
    Public Sub InitForm()
        ' common form initiation
        Dim ciCompany As Contact

        Try
            ciCompany = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
            sCompanyName = ciCompany.CompanyName
            sCompanyCats = ciCompany.Categories
        Catch ex As Exception
            MsgBox("Error finding company " & lSelItemOID & ": " & ex.Message)
            ' When the company can't be read, the list is filled with contacts under this
            ' placeholder name instead.
            sCompanyName = "CompanyNoname"
        Finally
            If Not ciCompany Is Nothing Then ciCompany.Dispose()
            ciCompany = Nothing
        End Try

        PopulateEmployeesList(Me.lstList, sCompanyName)
        ' On first load lContactID is 0, so this looks for the key "0".
        SetListViewSelection(Me.lstList, CStr(Me.lContactID))
        bInited = True

        ' Pushes a zeroed slot, which btnViewContact_Click later fills with the company OID while
        ' a profile is open.
        iSaved += 1
        ReDim Preserve lSavedOID(iSaved)
        lSavedOID(iSaved) = 0

        ' With no employees yet, the chooser opens straight away so the user can link one.
        If Me.lstList.Items.Count = 0 Then
            btnAddContact_Click()
        End If
    End Sub

    ''' <summary>
    ''' Opens the contact chooser, which reports its pick through the global iChosenID, where 0
    ''' means nothing was picked. The picked contact is linked only if it isn't already listed.
    ''' </summary>
    Private Sub btnAddContact_Click()
        Dim ci As Contact
        Dim bFound As Boolean
        Dim iContactInd As Integer
        Dim iTmp As Integer
        Dim lhWndNow As IntPtr
        Dim frmFrom As frmChooseContacts
        Dim iContID As Integer

        Try
            If RequestProcessesStop() = True Then Exit Sub

            ' Remembers the window that is active now so focus can be handed back to it after the
            ' modal dialog closes.
            lhWndNow = clsSysAPI.GetActiveWindow()

            frmFrom = New frmChooseContacts
            frmFrom.ShowDialog()

            iContID = iChosenID


            bFound = False

            For iContactInd = 0 To Me.lstList.Items.Count - 1
                ' The last column is the zero-width ID column, so its text is the row's OID and is
                ' compared as an integer.
                If CInt(Me.lstList.Items(iContactInd).SubItems(Me.lstList.Columns.Count - 1).Text) = iContID Then
                    bFound = True
                    Exit For
                End If
            Next

            If bFound = False And iContID <> 0 Then
                ' add employee
                Try
                    ' Linking means stamping this company's name and categories onto the existing
                    ' contact and saving it.
                    ci = pOLA.GetItemFromOid(iContID, ItemType.Contact)
                    ci.CompanyName = sCompanyName
                    SetCategoriesForContact(ci, Me.sCompanyCats)

                    ci.Save()
                Catch ex As Exception
                    MsgBox("Error finding employee " & iContID & ": " & ex.Message)
                Finally
                    If Not ci Is Nothing Then ci.Dispose()
                    ci = Nothing
                End Try
            End If

            frmFrom.Dispose()
            frmFrom = Nothing
            iTmp = clsSysAPI.SetForegroundWindow(lhWndNow)
            clsSysAPI.SetActiveWindow(lhWndNow)

            PopulateEmployeesList(Me.lstList, sCompanyName)
            SetListViewSelection(Me.lstList, CStr(Me.lContactID))

        Catch ex As Exception
            MsgBox("Error adding employee: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlinks rather than deletes: the contact keeps its record but loses its company name. The
    ''' row is then removed locally instead of repopulating the list.
    ''' </summary>
    Private Sub btnDeleteContact_Click()
        Dim ci As Contact

        Try
            If RequestProcessesStop() = True Then Exit Sub
            If Me.lstList.SelectedIndices.Count = 0 Then Exit Sub

            If ShowConfirm("Are you sure you want to remove link to employee '" & GetSelectedLVI(Me.lstList).Text & "'?") = True Then
                ci = pOLA.GetItemFromOid(Me.lContactID, ItemType.Contact)
                ci.CompanyName = ""
                ci.Save()

                Me.lstList.Items.RemoveAt(Me.lstList.SelectedIndices(0))
                If Me.lstList.Items.Count <> 0 Then
                    ' Selecting the first row raises SelectedIndexChanged, which moves lContactID
                    ' to that row.
                    Me.lstList.Items(0).Selected = True
                Else
                    lContactID = 0

                End If

            End If
        Catch ex As Exception
            MsgBox("Error deleting employee " & Me.lContactID & ": " & ex.Message)
        Finally
            If Not ci Is Nothing Then ci.Dispose()
            ci = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates a contact already linked to this company, selects it, and opens it for editing.
    ''' </summary>
    Private Sub btnNewContact_Click()
        Dim ci As Contact

        Try
            If RequestProcessesStop() = True Then Exit Sub

            ' create new contact record
            ci = Nothing
            Try
                ci = pOLA.CreateContact()

                ' Placeholder names, so the new record has something to show in the list before it
                ' is edited.
                ci.FirstName = "Noname"
                ci.LastName = "Noname"

                ci.CompanyName = Me.sCompanyName
                ' Company categories are copied only while a specific category filter is active;
                ' under either pseudo-category the new contact gets none.
                If StrComp(sCurCategory, "<All Categories>") <> 0 And StrComp(sCurCategory, "<No Category>") <> 0 Then
                    ci.Categories = Me.sCompanyCats
                Else
                    ci.Categories = ""
                End If

                ci.Save()

                ' The OID is read after Save so the repopulated list can select the new row.
                Me.lContactID = ci.Oid

            Catch ex As Exception
                MsgBox("Error creating employee: " & ex.Message)
                ' Exiting here still runs the Finally block, so the contact is disposed before
                ' leaving.
                Exit Sub
            Finally
                If Not ci Is Nothing Then ci.Dispose()
                ci = Nothing
            End Try

            ' regain focus
            PopulateEmployeesList(Me.lstList, sCompanyName)
            SetListViewSelection(Me.lstList, CStr(Me.lContactID))

            ' go to edit contact screen
            bSelItemNew = True
            btnViewContact_Click()

        Catch ex As Exception
            MsgBox("Error creating employee: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected employee in the profile form. The shared lSelItemOID is pointed at the
    ''' employee for the duration and then restored.
    ''' </summary>
    Private Sub btnViewContact_Click()
        Dim lhWndNow As IntPtr
        Dim iTmp As Integer
        Dim frmCI As frmProfile
        Dim ci As Contact

        Try
            If RequestProcessesStop() = True Then Exit Sub
            If Me.lstList.SelectedIndices.Count = 0 Then Exit Sub

            ' Pushes the company OID into the top slot before the global is overwritten with the
            ' employee's OID.
            Me.lSavedOID(Me.iSaved) = lSelItemOID
            lSelItemOID = CInt(GetSelectedLVIKey(Me.lstList))
            bSelItemCompany = False

            ' save overlapped window
            lhWndNow = clsSysAPI.GetActiveWindow()

            ' show contact
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            frmCI = New frmProfile
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            frmCI.ShowDialog()
            frmCI.Dispose()
            frmCI = Nothing


            ' regain focus
            iTmp = clsSysAPI.SetForegroundWindow(lhWndNow)
            clsSysAPI.SetActiveWindow(lhWndNow)

            ' check if contact deleted
            ci = Nothing
            ' Restores the company OID and recomputes bSelItemCompany from it. A value of 0 skips
            ' the lookup.
            lSelItemOID = Me.lSavedOID(Me.iSaved)
            Try
                If lSelItemOID <> 0 Then
                    ci = pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact)
                    bSelItemCompany = IsCompany(ci)
                End If
            Catch ex As Exception
                MsgBox("Error finding contact " & lSelItemOID & ": " & ex.Message)
            Finally
                If Not ci Is Nothing Then ci.Dispose()
                ci = Nothing
            End Try

            ' The list is rebuilt because the profile form may have edited or unlinked the
            ' contact.
            PopulateEmployeesList(Me.lstList, sCompanyName)
            SetListViewSelection(Me.lstList, CStr(Me.lContactID))

        Catch ex As Exception
            MsgBox("Error showing employee " & lContactID & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public entry points can't reach this; it repopulates only once InitForm has run.
    ''' </summary>
    Private Sub RefreshForm()
        ' refresh current form with current data, retain selection

        If bInited = True Then
            PopulateEmployeesList(Me.lstList, sCompanyName)
            SetListViewSelection(Me.lstList, CStr(Me.lContactID))
        End If
    End Sub

    Private Sub frmViewEmployees_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' form initiation
        Try
            With Me.lstList
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True

                ' Widths are fractions of the list width. For a width of 240 the first three
                ' columns get CInt(72), CInt(74.4) and CInt(84), so 72, 74 and 84.
                .Columns.Add(New ColHeader("First", CInt(.Width * 3 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Last", CInt(.Width * 3.1 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Company", CInt(.Width * 3.5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                ' Zero width hides the OID column. It must stay last, because duplicate checks and
                ' selection read the last subitem.
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            Me.BackColor = clrEditable3

            ' Resets the flag and the stack index before InitForm, which raises iSaved to 1.
            Me.bInited = False
            ' init SavedOID array
            Me.iSaved = 0

            Me.lContactID = 0

            InitForm()

        Catch ex As Exception
            MsgBox("Error loading employees screen: " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Lets other code stop RefreshForm from repopulating until InitForm runs again.
    ''' </summary>
    Public Sub ResetInited()
        bInited = False
    End Sub

    Private Sub frmViewEmployees_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' form closing

        Try
            ' Closing is refused while RequestProcessesStop returns True.
            If RequestProcessesStop() = True Then
                e.Cancel = True
                Exit Sub
            End If

            ' Pops the slot pushed by InitForm, shrinking the array to match.
            If Me.iSaved > 0 Then
                Me.iSaved -= 1
                ReDim Preserve Me.lSavedOID(Me.iSaved)
            End If

            bInited = False

        Catch ex As Exception
            MsgBox("Error closing employees screen: " & ex.Message)
        End Try

    End Sub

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
    ''' Keeps lContactID in step with the list, which every repopulation uses to restore the
    ''' selection. Clearing a selection leaves the last value unchanged.
    ''' </summary>
    Private Sub lstList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstList.SelectedIndexChanged
        Try
            If Me.lstList.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() = True Then Exit Sub

            Me.lContactID = CInt(GetSelectedLVIKey(Me.lstList))

        Catch ex As Exception
            MsgBox("Error selecting employee: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The list's context-menu items call the same handlers as the main menu.
    ''' </summary>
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

    ''' <summary>
    ''' Activating a row opens it just as the View menu does.
    ''' </summary>
    Private Sub lstList_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstList.ItemActivate
        btnViewContact_Click()
    End Sub

    Private Sub lstList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstList.ColumnClick
        ' Sorts by the clicked column, using the data type each ColHeader was given at load.
        SortListOnColumn(Me.lstList, e.Column)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' The form's title serves as the help topic.
        ShowHelp(Me.Text, "")
    End Sub

End Class
