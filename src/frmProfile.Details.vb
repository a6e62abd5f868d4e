' Runs a contact profile form with three tabs: detail fields, features and notes. Each tab is
' filled only the first time it is selected. Load sets up the list columns and calls
' RefreshForm(True), which reads the show-all and editing defaults and then fills the selected tab
' if its init flag is false. Detail edits share state across methods: sSelDetail holds the chosen
' key, and bUpdated marks a pending change unless bMyAction flags the change as programmatic.
' SetDetailText loads a value into an editor, and SaveDetailText writes it back to the Pocket
' Outlook contact. Closing saves every tab that was filled and appends the feature values to the
' contact body.
Imports System.Collections
Imports System.ComponentModel

Imports InTheHand.PocketOutlook
Imports InTheHand.Data.Adoce

Partial Public Class frmProfile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets up columns and colours once, clears the tab init flags for tabs 1 and 2, then fills
    ''' whichever tab is currently selected.
    ''' </summary>
    Private Sub frmProfile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            iTabHeight = tabPane.Height
            With lstDetails
                .FullRowSelect = True
                .Activation = ItemActivation.OneClick
                ' Widths are fractions of the list width. For a 240-pixel list, Detail gets 96 and
                ' Value gets CInt(127.2) = 127. The zero-width ID column keeps a key on each row
                ' without showing it.
                .Columns.Add("Detail", CInt(.Width * 4 / 10), HorizontalAlignment.Left)
                .Columns.Add("Value", CInt(.Width * 5.3 / 10), HorizontalAlignment.Left)
                .Columns.Add("ID", 0, HorizontalAlignment.Left)
                .HeaderStyle = ColumnHeaderStyle.None
            End With
            bUpdated = False
            With lstProfile
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                .Activation = ItemActivation.OneClick
                .Columns.Add(New ColHeader("Feature", CInt(.Width * 4.1 / 10), HorizontalAlignment.Left, False, 1))
                .Columns.Add(New ColHeader("Data", CInt(.Width * 5.2 / 10), HorizontalAlignment.Left, False, 1))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, 1))
            End With
            InitDatePickers()
            tabDetails.BackColor = clrEditable2
            tabFeatures.BackColor = clrEditable2
            tabNotes.BackColor = clrEditable2
            ' With these flags false, RefreshForm fills tab 0 or 1 the first time it becomes the
            ' selected tab.
            bInitedTab1 = False
            bInitedTab2 = False
            RefreshForm(True)
        Catch ex As Exception
            MsgBox("Error loading profile screen: " & ex.Message)
        End Try
    End Sub

    Private Sub txtDetails_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails.TextChanged
        ' SetDetailText sets bMyAction while it loads text, so that load does not count as a user
        ' edit.
        If bMyAction = True Then Exit Sub
        bUpdated = True
    End Sub

    ''' <summary>
    ''' Fetches the selected contact by OID, works out whether it is a company, sets the title and
    ''' header, fills the detail list and then restores the previous selection. The contact is
    ''' disposed in Finally even when loading fails.
    ''' </summary>
    Private Sub RefreshForm1()
        Dim conThis As Contact = Nothing
        Try
            conThis = CType(pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact), Contact)
            bSelItemCompany = IsCompany(conThis)
            If bSelItemCompany = True Then
                sThisCompanyName = conThis.CompanyName
            Else
                sThisCompanyName = ""
            End If
            If bSelItemCompany = True Then
                Me.Text = "Company Profile"
            Else
                Me.Text = "Person's Profile"
            End If
            lblName.Text = GetHeaderInfo(conThis, bSelItemCompany)
            If bEditable = True Then
                ' When editable, the list stops 4 pixels above the text box. When read-only, it
                ' stretches down to the text box's bottom and takes over its space.
                lstDetails.Height = txtDetails.Top - 4 - lstDetails.Top
                txtDetails.Visible = True
                cmbDetails.Visible = False
                btnEditGroups.Visible = True
            Else
                lstDetails.Height = txtDetails.Bottom - lstDetails.Top
                txtDetails.Visible = False
                cmbDetails.Visible = False
                btnEditGroups.Visible = False
            End If
            SetupLinksMenu(conThis)
            PopulateDetailsList(lstDetails, conThis, bSelItemCompany, bShowAll, bEditable)
            SetupCommonProfile(conThis, bSelItemCompany)
        Catch ex As Exception
            MsgBox("Error showing contact " & lSelItemOID & ": " & ex.Message)
        Finally
            If conThis Is Nothing = False Then
                conThis.Dispose()
            End If
            conThis = Nothing
        End Try
        ' These steps run even if the load above failed, so the editor always starts empty.
        txtDetails.Text = ""
        cmbDetails.Items.Clear()
        ' Reset after clearing txtDetails, because that clear fires TextChanged while bMyAction is
        ' false and would otherwise leave a spurious pending edit.
        bUpdated = False
        SetListViewSelection(lstDetails, sSelDetail)
        ' Calls the activation handler directly, with no event args, so the reselected detail is
        ' loaded into its editor.
        lstDetails_ItemActivate(lstDetails, Nothing)
    End Sub


    ''' <summary>
    ''' Enables or disables every feature-tab control according to bEditable, fills the templates
    ''' and feature list, clears the per-feature edit fields, then reselects lSelProfileID and
    ''' activates it.
    ''' </summary>
    Private Sub RefreshForm2()
        If bEditable = True Then
            cmbTemplate.Enabled = True
            cmbDetails2.Enabled = True
            txtDetails2.Enabled = True
            m_picker3.Enabled = True
            mnuTemplate.Enabled = True
            mnuFeature.Enabled = True
            mnuList2Feature.Enabled = True
        Else
            cmbTemplate.Enabled = False
            cmbDetails2.Enabled = False
            txtDetails2.Enabled = False
            m_picker3.Enabled = False
            mnuTemplate.Enabled = False
            mnuFeature.Enabled = False
            mnuList2Feature.Enabled = False
        End If
        PopulateTemplatesCombo()
        PopulateProfileList(lstProfile, lSelItemOID, bShowAll, bEditable)
        ' Cleared together with the text fields so no feature state from an earlier fill carries
        ' over.
        lUpdatedProfileID = 0
        lblFeature.Text = ""
        txtDetails2.Text = ""
        cmbDetails2.Text = ""
        cbLink.Checked = False
        mnuFollowLink.Enabled = False
        mnuListFollowLink.Enabled = False
        sDetailText = ""
        sOrigDetail = ""
        SetListViewSelection(lstProfile, CStr(lSelProfileID))
        lstProfile_ItemActivate(lstProfile, Nothing)
    End Sub

    ''' <summary>
    ''' With bInitial set, applies the stored show-all and editing options to all four menu copies
    ''' of each. It then switches the menu to the selected tab's menu and fills that tab, but only
    ''' once per init flag.
    ''' </summary>
    Private Sub RefreshForm(ByVal bInitial As Boolean)
        If bInitial = True Then
            ' The stored option value is negated before use.
            bShowAll = Not GetBoolContactOption("DefaultShowAll", bSelItemCompany)
            mnuShowAll.Checked = bShowAll
            mnuListShowAll.Checked = bShowAll
            mnu2ShowAll.Checked = bShowAll
            mnuList2ShowAll.Checked = bShowAll
            ' A newly created item always opens editable, and the flag is consumed so later
            ' refreshes read the option instead.
            If bSelItemNew = True Then
                bEditable = True
                bSelItemNew = False
            Else
                bEditable = Not GetBoolContactOption("DefaultAllowEditing", bSelItemCompany)
            End If
            mnuAllowEditing.Checked = bEditable
            mnuListAllowEditing.Checked = bEditable
            mnu2AllowEditing.Checked = bEditable
            mnuList2AllowEditing.Checked = bEditable
        End If
        ' Later calls for a tab that is already filled only swap the menu. Tabs that have never
        ' been selected remain unfilled.
        Select Case tabPane.SelectedIndex
            Case 0
                ' The menu is reassigned only when it differs, to avoid resetting a menu that is
                ' already in place.
                If Menu.Equals(menuMain) = False Then
                    Menu = menuMain
                End If
                If bInitedTab1 = False Then
                    RefreshForm1()
                    bInitedTab1 = True
                End If
            Case 1
                If Menu.Equals(menuMain2) = False Then
                    Menu = menuMain2
                End If
                If bInitedTab2 = False Then
                    RefreshForm2()
                    bInitedTab2 = True
                End If
            Case 2
                If Menu.Equals(menuMain3) = False Then
                    Menu = menuMain3
                End If
                If bInitedTab3 = False Then
                    RefreshForm3()
                    bInitedTab3 = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds body text by starting from GetBodyNote, adding "Group = name" when the contact has a
    ''' group in sCurCategory, then adding one "Feature = Data" line per feature row. The result is
    ''' stored as a null-terminated string in BodyInk and saved.
    ''' </summary>
    Private Sub ExportFeaturesToBody()
        Dim con As Contact = Nothing
        Dim i As Integer
        Dim sTmp, sGroupName As String
        Dim lGroupID As Integer
        Try
            con = CType(pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact), Contact)
            sTmp = GetBodyNote(con)
            lGroupID = GetContactGroup(con.Oid, sCurCategory)
            ' Group ID 0 means no group, so no Group line is written.
            If lGroupID <> 0 Then
                sGroupName = GetGroupName(lGroupID)
                If Len(sGroupName) > 0 Then
                    sTmp = sTmp & "Group = " & sGroupName & vbCrLf
                End If
            End If
            Dim lvi As ListViewItem
            With lstProfile.Items
                For i = 0 To .Count - 1
                    lvi = .Item(i)
                    ' Rows with empty Data are skipped. For rows ("Size","Large") and
                    ' ("Colour",""), only "Size = Large" plus CRLF is added.
                    If Len(lvi.SubItems(1).Text) > 0 Then
                        sTmp = sTmp & lvi.Text & " = " & lvi.SubItems(1).Text & vbCrLf
                    End If
                Next
            End With
            con.BodyInk = StringToAsciiz(sTmp)
            con.Save()
        Catch ex As Exception
            MsgBox("Error exporting contact features: " & ex.Message)
        Finally
            If con Is Nothing = False Then
                con.Dispose()
                con = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves each tab that was filled unless stopping processes cancels the close or the item was
    ''' deleted.
    ''' </summary>
    Private Sub frmProfile_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            ' A True result cancels the close, so nothing is saved and the form stays open.
            If RequestProcessesStop() = True Then
                e.Cancel = True
                Exit Sub
            End If
            If bSelItemDelete = True Then Exit Sub
            ' Moving focus off txtDetails fires its LostFocus save. The SaveDetailText call that
            ' follows then finds bUpdated false and does nothing.
            lstDetails.Focus()
            If bInitedTab1 = True Then SaveDetailText()
            If bInitedTab2 = True Then
                SaveUpdatedProfile()
                ' Runs after SaveUpdatedProfile and reads the feature list rows as they stand at
                ' that point.
                ExportFeaturesToBody()
            End If
            If bInitedTab3 = True Then SaveContactNotes()
        Catch ex As Exception
            MsgBox("Error closing profile screen: " & ex.Message)
        End Try
    End Sub

#Region "Edit Code - Detail screen"

#Region "Update visible text fields"
    ''' <summary>
    ''' Loads the selected detail's value into an editor. Most keys use the text box. PersonalGroup
    ''' and Categories switch to the combo, and the two date keys switch to the date picker. The
    ''' method exits when the form is read-only or no row is selected.
    ''' </summary>
    Private Sub SetDetailText()
        If bEditable = False Then Exit Sub
        Dim lvi As ListViewItem
        sSelDetail = GetSelectedLVIKey(lstDetails)
        If sSelDetail Is Nothing Then Exit Sub
        bMyAction = True
        With txtDetails
            .Text = GetSelectedLVI(lstDetails).SubItems(1).Text
            ' sOldValue keeps the value shown before editing starts.
            sOldValue = .Text
            .Visible = True
            .SelectionStart = 0
            ' Selecting all the text means typing replaces the old value.
            .SelectionLength = Len(txtDetails.Text)
            .Focus()
        End With
        With cmbDetails
            .Width = txtDetails.Width
            .Enabled = True
            .Visible = False
        End With
        With m_picker2
            .Width = txtDetails.Width
            .Visible = False
        End With
        btnEditGroups.Text = "x"
        ' Fills the combo with a blank entry (ID 0) followed by the group names sorted
        ' alphabetically, each carrying its ID. For example, groups {"B":5, "A":3} give the
        ' entries "", "A", "B".
        If sSelDetail = "PersonalGroup" Then
            Dim sTmp As String
            Dim dGroups As Hashtable
            Dim i As Integer
            Dim lGroupNum As Integer = -1
            Dim ali As ArrayList
            sTmp = txtDetails.Text
            Dim s As String
            cmbDetails.Items.Clear()
            i = cmbDetails.Items.Add(New MyList("", 0))
            ' An empty current value matches the blank entry.
            If sTmp = "" Then lGroupNum = i
            dGroups = ReadGroupNameVals(sCurCategory)
            ali = New ArrayList()
            ali.AddRange(dGroups.Keys)
            ali.Sort()
            For Each s In ali
                i = cmbDetails.Items.Add(New MyList(s, CInt(dGroups(s))))
                If sTmp = s Then lGroupNum = i
            Next
            ' If the current text names no known group, lGroupNum stays -1. The blank entry is
            ' then chosen, and both the text box and the list row are cleared.
            If lGroupNum >= 0 Then
                cmbDetails.SelectedIndex = lGroupNum
            Else
                cmbDetails.SelectedIndex = 0
                txtDetails.Text = ""
                lvi = GetSelectedLVI(lstDetails)
                If Not lvi Is Nothing Then
                    lvi.SubItems(1).Text = ""
                End If
            End If
            btnEditGroups.Text = "..."
            cmbDetails.Visible = True
            txtDetails.Visible = False
            cmbDetails.Focus()
        ElseIf sSelDetail = "Categories" Then
            btnEditGroups.Text = "..."
            cmbDetails.Enabled = False
            cmbDetails.Visible = True
            txtDetails.Visible = False
            cmbDetails.Items.Clear()
            Dim iIndex As Integer = cmbDetails.Items.Add(txtDetails.Text)
            cmbDetails.SelectedIndex = iIndex
        ElseIf sSelDetail = "Birthday" Or sSelDetail = "Anniversary" Then
            Try
                If Len(txtDetails.Text) > 0 Then
                    m_picker2.Value = CType(txtDetails.Text, Date)
                Else
                    ' An empty date defaults to today with the time part removed. If parsing
                    ' fails, a message is shown but the picker is still displayed.
                    m_picker2.Value = DateValue(CStr(Now()))
                End If
            Catch ex As Exception
                MsgBox("Error getting date value: " & ex.Message)
            End Try
            m_picker2.Visible = True
            txtDetails.Visible = False
        End If
        ' Cleared so that opening an editor never triggers a save by itself.
        bUpdated = False
        bMyAction = False
    End Sub
#End Region

#Region "Save Selected Detail element"
    ''' <summary>
    ''' Writes the edited value to the contact field that matches sSelDetail, saves it and refreshes
    ''' the header, then mirrors the value into the list row. bUpdated is consumed first, so
    ''' repeated calls such as LostFocus followed by Closing save only once.
    ''' </summary>
    Private Sub SaveDetailText()
        If bUpdated = False Then Exit Sub
        bUpdated = False
        If sSelDetail = "" Then Exit Sub
        Dim conThis As Contact = Nothing
        Dim bGoOn As Boolean = True
        Dim bLVIOk As Boolean = True
        Dim sNewFName, sNewLName As String
        sNewFName = ""
        sNewLName = ""
        Dim lvi As ListViewItem
        Try
            conThis = CType(pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact), Contact)
            Select Case sSelDetail
                Case "FirstName"
                    sNewFName = Trim(txtDetails.Text)
                    ' When the contact has no real last name (empty or "Noname"), the last word of
                    ' the typed name becomes the last name. For example, "Mary Jane Smith" becomes
                    ' first name "Mary Jane" and last name "Smith".
                    If Len(sNewFName) > 0 And (conThis.LastName = "" Or conThis.LastName = "Noname") Then
                        Dim iSp As Integer = sNewFName.LastIndexOf(" ")
                        If iSp >= 0 Then
                            sNewLName = sNewFName.Substring(iSp + 1)
                            sNewFName = sNewFName.Substring(0, iSp)
                            conThis.LastName = sNewLName
                        End If
                    End If
                    conThis.FirstName = sNewFName
                    ' FileAs is rebuilt as "Last, First", as whichever single name exists, or as
                    ' the company name when both names are empty. That last case also marks the
                    ' item as a company.
                    If conThis.FirstName = "" Then
                        If conThis.LastName = "" Then
                            conThis.FileAs = conThis.CompanyName
                            bSelItemCompany = True
                        Else
                            conThis.FileAs = conThis.LastName
                        End If
                    ElseIf conThis.LastName = "" Then
                        conThis.FileAs = conThis.FirstName
                    Else
                        conThis.FileAs = conThis.LastName & ", " & conThis.FirstName
                    End If
                Case "LastName"
                    ' Unlike FirstName, the last name is stored exactly as typed, without
                    ' trimming.
                    conThis.LastName = txtDetails.Text
                    If conThis.LastName = "" Then
                        If conThis.FirstName = "" Then
                            conThis.FileAs = conThis.CompanyName
                            bSelItemCompany = True
                        Else
                            conThis.FileAs = conThis.FirstName
                        End If

                    ElseIf conThis.FirstName = "" Then
                        conThis.FileAs = conThis.LastName
                    Else
                        conThis.FileAs = conThis.LastName & ", " & conThis.FirstName
                    End If
                Case "JobTitle"
                    conThis.JobTitle = txtDetails.Text
                Case "Department"
                    conThis.Department = txtDetails.Text
                Case "CompanyName"
                    Dim sOldVal As String
                    Dim sCat As String
                    sOldVal = conThis.CompanyName
                    conThis.CompanyName = txtDetails.Text
                    ' When the contact now counts as a company, its person names are cleared and
                    ' it is saved here. bGoOn is set false to skip the second save, and a changed
                    ' name is also applied to every contact linked to the old company name.
                    If IsCompany(conThis) = True Then
                        conThis.FirstName = ""
                        conThis.LastName = ""
                        conThis.FileAs = conThis.CompanyName
                        sCat = conThis.Categories
                        conThis.Save()
                        bGoOn = False
                        If sOldVal <> txtDetails.Text Then
                            ChangeCompanyForAllContacts(sOldVal, txtDetails.Text)
                        End If
                    End If
                Case "BusinessAddressStreet"
                    conThis.BusinessAddressStreet = txtDetails.Text
                Case "BusinessAddressPostalCode"
                    conThis.BusinessAddressPostalCode = txtDetails.Text
                Case "BusinessAddressState"
                    conThis.BusinessAddressState = txtDetails.Text
                Case "BusinessAddressCity"
                    conThis.BusinessAddressCity = txtDetails.Text
                Case "BusinessTelephoneNumber"
                    conThis.BusinessTelephoneNumber = txtDetails.Text
                Case "BusinessFaxNumber"
                    conThis.BusinessFaxNumber = txtDetails.Text
                Case "Email1Address"
                    conThis.Email1Address = txtDetails.Text
                Case "MobileTelephoneNumber"
                    conThis.MobileTelephoneNumber = txtDetails.Text
                Case "CarTelephoneNumber"
                    conThis.CarTelephoneNumber = txtDetails.Text
                Case "PagerNumber"
                    conThis.PagerNumber = txtDetails.Text
                Case "HomeTelephoneNumber"
                    conThis.HomeTelephoneNumber = txtDetails.Text
                Case "HomeFaxNumber"
                    conThis.HomeFaxNumber = txtDetails.Text
                Case "Email2Address"
                    conThis.Email2Address = txtDetails.Text
                Case "Spouse"
                    conThis.Spouse = txtDetails.Text
                Case "Children"
                    conThis.Children = txtDetails.Text
                Case "Birthday"
                    If Len(txtDetails.Text) > 0 Then
                        conThis.Birthday = CType(txtDetails.Text, Date)
                    Else
                        ' An empty date text stores the default Date value.
                        conThis.Birthday = New Date()
                    End If
                Case "Anniversary"
                    If Len(txtDetails.Text) > 0 Then
                        conThis.Anniversary = CType(txtDetails.Text, Date)
                    Else
                        conThis.Anniversary = New Date()
                    End If
                Case "HomeAddressStreet"
                    conThis.HomeAddressStreet = txtDetails.Text
                Case "HomeAddressCity"
                    conThis.HomeAddressCity = txtDetails.Text
                Case "HomeAddressPostalCode"
                    conThis.HomeAddressPostalCode = txtDetails.Text
                Case "HomeAddressState"
                    conThis.HomeAddressState = txtDetails.Text
                Case "PersonalGroup"
                    ' The contact's existing group in sCurCategory is removed before the combo's
                    ' selected ID is assigned. A company passes the new group on to its company
                    ' contacts.
                    DeleteContactGroup(conThis.Oid, sCurCategory)
                    Dim groupItem As MyList = CType(cmbDetails.Items.Item(cmbDetails.SelectedIndex), MyList)
                    SetGroupForContact(conThis.Oid, groupItem.ItemData)
                    If IsCompany(conThis) = True Then
                        SetGroupForCompanyContacts(conThis.CompanyName, groupItem.ItemData)
                    End If
                Case "ParentCompany"
                    ' SetParentCompany's result decides whether the contact is saved below.
                    bGoOn = SetParentCompany(lSelItemOID, txtDetails.Text)
            End Select
            If bGoOn = True Then
                conThis.Save()
            End If
            ' The header is refreshed because name or company edits change it.
            lblName.Text = GetHeaderInfo(conThis, bSelItemCompany)
        Catch ex As Exception
            MsgBox("Error saving contact details: " & ex.Message)
            ' After a failure the list row is not updated, so it keeps its old value.
            bLVIOk = False
        Finally
            If conThis Is Nothing = False Then
                conThis.Dispose()
            End If
            conThis = Nothing
        End Try
        ' For FirstName the row shows the split first part, and a split-off last name also updates
        ' the LastName row.
        If bLVIOk = True Then
            lvi = GetListViewItem(lstDetails, sSelDetail)
            If lvi Is Nothing = False Then
                If sSelDetail = "FirstName" Then
                    lvi.SubItems(1).Text = sNewFName
                Else
                    lvi.SubItems(1).Text = txtDetails.Text
                End If
            End If
            If sSelDetail = "FirstName" And Len(sNewLName) > 0 Then
                lvi = GetListViewItem(lstDetails, "LastName")
                If lvi Is Nothing = False Then
                    lvi.SubItems(1).Text = sNewLName
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Hides the soft input panel and saves any pending detail edit when the text box loses focus.
    ''' </summary>
    Private Sub txtDetails_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails.LostFocus
        Try
            DisableSIP(sipObj)
            SaveDetailText()
        Catch ex As Exception
            MsgBox("Error saving detail: " & ex.Message)
        End Try
    End Sub
#End Region

End Class
