' Drives the profile and custom-notes tabs of a contact form. Activating a feature in lstProfile
' loads its CONTACT_PROFILES row into the cached strings sOrigDetail and sDetailText. It then
' shows one of three editors: a lookup combo, a date picker or the text box. Edits mark the row in
' lUpdatedProfileID, and SaveUpdatedProfile writes it back when focus leaves or another feature is
' activated. bMyAction stops change handlers from reacting while code fills controls. The notes
' tab rebuilds the contact body from the typed notes plus the body's existing " = " lines, and
' menu handlers only forward to the button procedures.
Imports InTheHand.Data.Adoce
Imports InTheHand.PocketOutlook
Imports System.IO

Partial Public Class frmProfile
    Inherits System.Windows.Forms.Form

#Region "Profile"
    ''' <summary>
    ''' Deletes the selected feature row from the database, then clears the editor and activates the
    ''' first remaining item so the detail controls show a real row.
    ''' </summary>
    Private Sub btnDelFeature_Click()
        'this procedure removes the selected feature from the current contact
        'and removes the details

        Try
            'request confirmation
            If RequestProcessesStop() Then Exit Sub

            ' Only the first selected index is used; with no selection nothing happens.
            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub
            ' sSQL is reused: first as the confirmation prompt, then as the DELETE statement.
            Dim sSQL As String = "Are you sure you want to delete feature '" & GetSelectedLVI(lstProfile).Text & "'?"
            If ShowConfirm(sSQL) = False Then Exit Sub

            ' The row is deleted before the list item is removed, so if AdoUpdate throws, the item
            ' stays listed and only the message is shown.
            sSQL = "DELETE FROM CONTACT_PROFILES WHERE CP_ID=" & CInt(GetSelectedLVIKey(lstProfile))
            AdoUpdate(sSQL)

            'clear up the details and select the first feature
            txtDetails2.Text = ""
            ' Clearing txtDetails2 above raised TextChanged while the deleted item was still
            ' selected, marking its key as pending. The later SaveUpdatedProfile then finds no
            ' record for that key and writes nothing.
            cmbDetails2.Items.Clear()
            lblFeature.Text = ""
            cbLink.Checked = False
            ' The selected index is still valid here because the list has not changed since the
            ' selection was read.
            lstProfile.Items.RemoveAt(lstProfile.SelectedIndices(0))
            ' Items.Count is used as a Boolean; any nonzero count is true.
            If lstProfile.Items.Count Then
                lstProfile.Items(0).Selected = True
                ' The handler is called directly with Nothing for its arguments so the new first
                ' item is loaded exactly as if the user had activated it.
                lstProfile_ItemActivate(lstProfile, Nothing)
            End If
        Catch ex As Exception
            MsgBox("Error deleting feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from the current contact (lSelItemOID) every feature whose CP_DETAIL_ID matches a
    ''' detail of the selected template. The template and its detail rows stay in the database; only
    ''' the contact's features go.
    ''' </summary>
    Private Sub btnDelTemplate_Click()
        Dim rs As Recordset
        Dim alTemplateDetails As ArrayList
        Dim lDetail As Integer
        Dim ml As MyList
        Dim sSQL As String

        Try
            'this procedure will delete the current template of features
            'the template is only deleted from the feature list
            'all features in the template are deleted from the contact included in the template

            'check that there is a selection
            If RequestProcessesStop() Then Exit Sub

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub
            ' ItemData of the MyList entry carries the template's CT_ID, set by
            ' PopulateTemplatesCombo.
            ml = CType(cmbTemplate.Items(cmbTemplate.SelectedIndex), MyList)

            'now get details of the template
            sSQL = "SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_TEMPLATE_ID=" _
             & ml.ItemData
            rs = AdoSelect(sSQL)

            ' All detail ids are buffered and the recordset is closed before any DELETE runs.
            alTemplateDetails = New ArrayList()
            With rs
                While Not .EOF
                    alTemplateDetails.Add(CType(.Fields("CTD_ID").Value, Integer))
                    .MoveNext()
                End While
                .Close()
            End With
            rs = Nothing

            'now delete all the features in the template
            For Each lDetail In alTemplateDetails
                ' One DELETE per template detail; a detail the contact never had simply deletes
                ' zero rows.
                sSQL = "DELETE FROM CONTACT_PROFILES WHERE CP_CONTACT_ID = " & lSelItemOID & " AND " _
                & "CP_DETAIL_ID = " & lDetail
                AdoUpdate(sSQL)
            Next lDetail
            alTemplateDetails.Clear()
            ml = Nothing

            ' A value still being typed is saved first. Clearing the box then marks the selected
            ' feature as edited; it may lie outside the template, so that mark is dropped.
            SaveUpdatedProfile()
            txtDetails2.Text = ""
            lUpdatedProfileID = 0
            cmbDetails2.Items.Clear()
            lblFeature.Text = ""
            cbLink.Checked = False
            ' The list is rebuilt from the database because several rows may be gone, unlike the
            ' single RemoveAt used for one feature.
            PopulateProfileList(lstProfile, lSelItemOID, bShowAll, bEditable)
            If lstProfile.Items.Count Then
                lstProfile.Items(0).Selected = True
                lstProfile_ItemActivate(lstProfile, Nothing)
            End If
        Catch ex As Exception
            MsgBox("Error deleting template: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens frmEditFeature modally, configured with a query for the selected row and the
    ''' CONTACT_PROFILES column names it should edit. Afterwards the list is reloaded, the same row
    ''' is reselected by key, and its details are shown again.
    ''' </summary>
    Private Sub btnEditFeature_Click()
        'this procedure edits the details of the current feature
        Dim fpe As frmEditFeature
        Dim iHwnd As IntPtr
        Dim iReturn As Integer
        Dim iLVISelect As Integer

        Try
            'do not allow editing when the next process is pending
            If RequestProcessesStop() Then Exit Sub

            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub

            'store the current selection
            iLVISelect = GetSelectedLVIKey(lstProfile)

            ' The active window handle is kept so focus can be handed back to this form after the
            ' dialog closes.
            iHwnd = clsSysAPI.GetActiveWindow
            fpe = New frmEditFeature
            With fpe
                .sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_ID=" & CInt(GetSelectedLVIKey(lstProfile))
                .sFldID = "CP_ID"
                .sFldName = "CP_NAME"
                .sFldType = "CP_TYPE"
                .sFldFormat = "CP_FORMAT"
                .sFldImp = "CP_IMPORTANCE"
                .sFldDefValue = ""
                .sFldLookup = ""
                .sFldDesc = ""
                .sFldURL = "CP_URL"
            End With
            ' ShowDialog blocks until the editor closes; the form is then disposed because it is
            ' not reused.
            fpe.ShowDialog()
            fpe.Dispose()
            fpe = Nothing

            iReturn = clsSysAPI.SetForegroundWindow(iHwnd)
            clsSysAPI.SetActiveWindow(iHwnd)

            'update the existing listview
            PopulateProfileList(lstProfile, lSelItemOID, bShowAll, bEditable)
            'and restore the selection
            SetListViewSelection(lstProfile, iLVISelect)

            lstProfile_ItemActivate(lstProfile, Nothing)
        Catch ex As Exception
            MsgBox("Error editing feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the template editor modally, then rebuilds the template combo so it shows whatever
    ''' templates exist after the dialog.
    ''' </summary>
    Private Sub btnTemplates_Click()
        'this procedure runs the templates screen

        Try
            'do not allow editing when the next process is pending
            If RequestProcessesStop() Then Exit Sub

            Dim iHwnd As IntPtr
            Dim iReturn As Integer

            iHwnd = clsSysAPI.GetActiveWindow
            Dim fet As New frmEditTemplate
            fet.ShowDialog()
            fet.Dispose()
            fet = Nothing

            iReturn = clsSysAPI.SetForegroundWindow(iHwnd)
            clsSysAPI.SetActiveWindow(iHwnd)

            'refresh the combo
            PopulateTemplatesCombo()
        Catch ex As Exception
            MsgBox("Error showing templates: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds cmbTemplate from CONTACT_TEMPLATES in CT_NAME order, skipping rows whose CT_DEPR is
    ''' true. It reselects the entry named sCurTemplate, else the first entry; with no templates it
    ''' leaves no selection.
    ''' </summary>
    Private Sub PopulateTemplatesCombo()
        Dim rs As Recordset
        Dim lPos As Integer
        Dim ml As MyList
        Dim sSQL As String

        cmbTemplate.Items.Clear()
        sSQL = "SELECT * FROM CONTACT_TEMPLATES ORDER BY CT_NAME"
        rs = AdoSelect(sSQL)
        'feed each template to the combo
        With rs
            While Not .EOF
                If Not .Fields("CT_DEPR").Value Then
                    ml = New MyList(CType(.Fields("CT_NAME").Value, String), CType(.Fields("CT_ID").Value, Integer))
                    lPos = cmbTemplate.Items.Add(ml)
                    ' Once a match is selected, SelectedIndex is no longer negative, so with
                    ' duplicate names the first in name order wins.
                    If cmbTemplate.SelectedIndex < 0 Then
                        If ml.Name = sCurTemplate Then
                            ' Setting SelectedIndex raises cmbTemplate_SelectedIndexChanged, which
                            ' stores the same name back into sCurTemplate.
                            cmbTemplate.SelectedIndex = lPos
                        End If
                    End If
                End If
                .MoveNext()
            End While
            If cmbTemplate.SelectedIndex < 0 Then
                ' In this fallback the change event makes the first template's name the new
                ' sCurTemplate.
                If cmbTemplate.Items.Count > 0 Then cmbTemplate.SelectedIndex = 0
            End If
            .Close()
        End With
        rs = Nothing
        ml = Nothing
    End Sub

    ''' <summary>
    ''' Any change to the text, including ones made by code, marks the selected row as pending by
    ''' storing its key. Code that only fills the box therefore has to reset lUpdatedProfileID
    ''' afterwards.
    ''' </summary>
    Private Sub txtDetails2_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails2.TextChanged
        Try
            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub
            lUpdatedProfileID = CType(GetSelectedLVIKey(lstProfile), Integer)
        Catch ex As Exception
            MsgBox("Error changing text: " & ex.Message)
        End Try
    End Sub

    Private Sub txtDetails2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails2.GotFocus
        ' While editing, the box shows the raw stored value; LostFocus puts the formatted text
        ' back. Showing it is no edit, so the pending mark it raised is cleared.
        txtDetails2.Text = sOrigDetail
        lUpdatedProfileID = 0
        sipObj.Enabled = True
    End Sub

    ''' <summary>
    ''' Commits a pending edit when the text box loses focus, then shows the display text again.
    ''' </summary>
    Private Sub txtDetails2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails2.LostFocus
        'disable the sip
        Try
            DisableSIP(sipObj)

            SaveUpdatedProfile()
            ' After a successful save sDetailText equals the typed text. Assigning Text may raise
            ' TextChanged and re-mark the row, so the mark is cleared on the next line.
            txtDetails2.Text = sDetailText
            lUpdatedProfileID = 0
        Catch ex As Exception
            MsgBox("Error saving feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes txtDetails2.Text and the current time into the row whose key is in lUpdatedProfileID.
    ''' It then mirrors the text into the list's second column and both cached strings, so later
    ''' focus changes show the saved value. No comparison with the stored value is made: any nonzero
    ''' key causes a write.
    ''' </summary>
    Private Sub SaveUpdatedProfile()
        'this procedure is called when moving to another feature
        'it saves the last updated (if any) feature - if the value has changed
        Dim rs As Recordset
        Dim lvi As ListViewItem
        Dim sSQL As String

        ' Zero means nothing is pending; every caller may invoke this freely.
        If lUpdatedProfileID = 0 Then Exit Sub

        sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_ID=" & lUpdatedProfileID
        rs = AdoSelectDyn(sSQL)
        If Not rs.EOF Then
            rs.Fields("CP_VALUE").Value = txtDetails2.Text
            rs.Fields("CP_DATE").Value = Now
            rs.Update()
        End If
        rs.Close()
        rs = Nothing

        ' The list item is found by its key as a string; if it is not listed, only the database
        ' and not the caches is updated.
        lvi = GetListViewItem(lstProfile, CStr(lUpdatedProfileID))
        If Not lvi Is Nothing Then
            lvi.SubItems(1).Text = txtDetails2.Text
            sOrigDetail = txtDetails2.Text
            sDetailText = txtDetails2.Text
        End If
        lvi = Nothing
        ' Clearing the key last makes a second call a no-op.
        lUpdatedProfileID = 0
    End Sub

    ''' <summary>
    ''' The main-menu and context-menu entries below only forward to the button procedures, so each
    ''' action has one implementation.
    ''' </summary>
    Private Sub mnuTemplateAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTemplateAdd.Click
        btnAddTemplate_Click()
    End Sub

    Private Sub mnuTemplateDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTemplateDel.Click
        btnDelTemplate_Click()
    End Sub

    Private Sub mnuTemplateEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTemplateEdit.Click
        btnTemplates_Click()
    End Sub

    Private Sub mnuFeatureEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFeatureEdit.Click
        btnEditFeature_Click()
    End Sub

    Private Sub mnuFeatureNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFeatureNew.Click
        btnAddFeature_Click()
    End Sub

    Private Sub mnuFeatureDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFeatureDel.Click
        btnDelFeature_Click()
    End Sub

    ''' <summary>
    ''' Copies the picked lookup value into the hidden text box, which is what SaveUpdatedProfile
    ''' writes, and marks the selected row as pending.
    ''' </summary>
    Private Sub cmbDetails2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDetails2.SelectedIndexChanged
        'this procedure will set the details of the feature
        'based on a picked value from the cmbDetails combo

        Try
            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub

            'check that there is an item list
            If cmbDetails2.SelectedIndex < 0 Then Exit Sub

            'set the text box value
            txtDetails2.Text = CType(cmbDetails2.Items(cmbDetails2.SelectedIndex), String)
            lUpdatedProfileID = GetSelectedLVIKey(lstProfile)
        Catch ex As Exception
            MsgBox("Error setting feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The combo has no LostFocus of its own to restore text, so leaving it just commits the picked
    ''' value.
    ''' </summary>
    Private Sub cmbDetails2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDetails2.LostFocus
        'this procedure is called when moving to another feature
        'it saves the last updated (if any) feature - if the value has changed
        SaveUpdatedProfile()
    End Sub

    Private Sub mnuCmbTemplateAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCmbTemplateAdd.Click
        btnAddTemplate_Click()
    End Sub

    Private Sub mnuCmbTemplateDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCmbTemplateDel.Click
        btnDelTemplate_Click()
    End Sub

    Private Sub mnuCmbTemplateEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCmbTemplateEdit.Click
        btnTemplates_Click()
    End Sub

    Private Sub mnuListFeatureEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListFeatureEdit.Click
        btnEditFeature_Click()
    End Sub

    Private Sub mnuListFeatureNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListFeatureNew.Click
        btnAddFeature_Click()
    End Sub

    Private Sub mnuListFeatureDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListFeatureDel.Click
        btnDelFeature_Click()
    End Sub

    ''' <summary>
    ''' The template is remembered by name, not index, because PopulateTemplatesCombo rebuilds the
    ''' items and positions may shift.
    ''' </summary>
    Private Sub cmbTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplate.SelectedIndexChanged
        Dim ml As MyList

        Try
            If cmbTemplate.SelectedIndex < 0 Then Exit Sub
            ml = CType(cmbTemplate.Items(cmbTemplate.SelectedIndex), MyList)
            sCurTemplate = ml.Name
        Catch ex As Exception
            MsgBox("Error selecting template: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the activated feature and picks its editor. A template lookup query gives the combo, a
    ''' CP_TYPE equal to vbDate gives the date picker, and anything else gives the text box. The two
    ''' follow-link menus are enabled only when CP_URL is set.
    ''' </summary>
    Private Sub lstProfile_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstProfile.ItemActivate
        Dim rs As Recordset
        Dim bLookup As Boolean
        Dim bDateBox As Boolean
        Dim lDetail As Integer
        Dim ml As MyList
        Dim sSQL As String
        Dim sLookup

        Try
            bLookup = False
            bDateBox = False

            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub

            If RequestProcessesStop() Then Exit Sub

            'update anything pending
            SaveUpdatedProfile()

            lblFeature.Text = GetSelectedLVI(lstProfile).Text & ":"
            'get the value for this attribute
            lDetail = GetSelectedLVIKey(lstProfile)

            'get the current value in the db (if any) for this feature
            sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_ID=" & lDetail
            rs = AdoSelect(sSQL)
            If Not rs.EOF Then
                sOrigDetail = rs.Fields("CP_VALUE").Value
                ' sOrigDetail keeps the raw stored value shown while editing; sDetailText is the
                ' formatted form shown otherwise.
                sDetailText = GetFormattedValue(rs.Fields("CP_VALUE").Value, CType(rs.Fields("CP_TYPE").Value, Integer), rs.Fields("CP_FORMAT").Value)
                lDetail = NullVal(rs.Fields("CP_DETAIL_ID").Value, 0)
                If rs.Fields("CP_TYPE").Value = vbDate Then
                    bDateBox = True
                End If
                ' A null or zero CP_URL means the feature has no link.
                If NullVal(rs.Fields("CP_URL").Value, 0) = 0 Then
                    cbLink.Checked = False
                    mnuFollowLink.Enabled = False
                    mnuListFollowLink.Enabled = False
                Else
                    cbLink.Checked = True
                    mnuFollowLink.Enabled = True
                    mnuListFollowLink.Enabled = True
                End If
            Else
                sOrigDetail = ""
                sDetailText = ""
                lDetail = 0
                cbLink.Checked = False
                mnuFollowLink.Enabled = False
                mnuListFollowLink.Enabled = False
            End If
            rs.Close()
            rs = Nothing

            If IsDBNull(sOrigDetail) Then sOrigDetail = ""
            If IsDBNull(sDetailText) Then sDetailText = ""

            txtDetails2.Text = sDetailText

            ' A nonzero detail id means the feature came from a template detail, which may define
            ' a lookup.
            If lDetail Then
                'get the template for the attribute
                sLookup = AdoGetFirstField("SELECT CTD_LOOKUP FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=" & lDetail)
                If NullVal(sLookup, "") <> "" Then
                    bLookup = True
                End If
            End If

            If bLookup Then
                rs = AdoSelect(sLookup)
                cmbDetails2.Items.Clear()
                While Not rs.EOF
                    If Not IsDBNull(rs.Fields(0).Value) Then
                        cmbDetails2.Items.Add(rs.Fields(0).Value)
                    End If
                    rs.MoveNext()
                End While
                ' The current value is set as combo text so it shows even when it is not among the
                ' lookup values.
                cmbDetails2.Text = sDetailText
                rs.Close()
                rs = Nothing
            End If

            ' While set, the date picker's ValueChanged handler does not overwrite txtDetails2 as
            ' the picker is loaded.
            bMyAction = True

            If bLookup Then
                cmbDetails2.Visible = True
                txtDetails2.Visible = False
                m_picker3.Visible = False
                cmbDetails2.Focus()
            Else
                cmbDetails2.Visible = False
                If bDateBox Then
                    Try
                        If Len(txtDetails2.Text) > 0 Then
                            ' The text is parsed back to a Date; empty text gives today. On a
                            ' parse error the message shows but the picker is still displayed.
                            m_picker3.Value = CType(txtDetails2.Text, Date)
                        Else
                            m_picker3.Value = DateValue(Now)
                        End If
                    Catch ex As Exception
                        MsgBox("Error getting date value: " & ex.Message)
                    End Try
                    m_picker3.Visible = True
                    txtDetails2.Visible = False
                Else
                    m_picker3.Visible = False
                    With txtDetails2
                        .Visible = True
                        .SelectionStart = 0
                        .SelectionLength = Len(.Text)
                        .Focus()
                    End With
                End If
            End If
            bMyAction = False
            ' Setting txtDetails2.Text above raised TextChanged and marked the row. For example,
            ' activating row 12 stores 12 there, and this reset means that merely viewing a
            ' feature never saves it.
            lUpdatedProfileID = 0
            ml = Nothing
        Catch ex As Exception
            MsgBox("Error selecting feature: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuFollowLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFollowLink.Click
        btnFollowLink_Click()
    End Sub

    Private Sub mnuListFollowLink_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListFollowLink.Click
        btnFollowLink_Click()
    End Sub

#End Region

    Private Sub lstProfile_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstProfile.ColumnClick
        'sort the list depending on the selected column
        SortListOnColumn(lstProfile, e.Column)
    End Sub

    ''' <summary>
    ''' On a tab change, unsaved notes are written before the form refreshes; the result of
    ''' RequestProcessesStop is not used here.
    ''' </summary>
    Private Sub tabPane_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabPane.SelectedIndexChanged
        'this replaces the UI.SelectedPageChanged
        If Not bFormInited Then Exit Sub

        'request confirmation
        RequestProcessesStop()

        If bUpdatedNotes Then
            SaveContactNotes()
        End If

        RefreshForm(False)
    End Sub

    Private Sub mnu2AllowEditing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu2AllowEditing.Click
        btnAllowEditing_Click()
    End Sub

    Private Sub mnuList2AllowEditing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList2AllowEditing.Click
        btnAllowEditing_Click()
    End Sub

    Private Sub mnu2ShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu2ShowAll.Click
        btnShowAll_Click()
    End Sub

    Private Sub mnuList2ShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList2ShowAll.Click
        btnShowAll_Click()
    End Sub

    ''' <summary>
    ''' Mirrors the first tab's date picker into txtDetails as a short date, or clears the text when
    ''' IsDateOk rejects the value.
    ''' </summary>
    Private Sub m_picker2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_picker2.ValueChanged
        If bMyAction Then Exit Sub

        If IsDateOk(m_picker2.Value) Then
            txtDetails.Text = Format(m_picker2.Value, "Short Date")
        Else
            txtDetails.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The short-date text raises TextChanged on txtDetails2, so a picked date becomes a pending
    ''' edit saved like typed text.
    ''' </summary>
    Private Sub m_picker3_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_picker3.ValueChanged
        If bMyAction Then Exit Sub

        If IsDateOk(m_picker3.Value) Then
            txtDetails2.Text = Format(m_picker3.Value, "Short Date")
        Else
            txtDetails2.Text = ""
        End If
    End Sub

#Region "Custom notes"
    ''' <summary>
    ''' Keeps only body lines containing " = ", each ending with CRLF. For example, a body of "Call
    ''' back" and "Colour = Red" yields "Colour = Red" plus CRLF.
    ''' </summary>
    Private Function GetBodyFeatures(ByRef pItem As Contact) As String
        'this function will get all the features from the item body
        Dim sSource As String
        Dim sLine As String
        Dim sFeatures As String
        Dim sr As StringReader

        sFeatures = ""
        sSource = pItem.Body
        sr = New StringReader(sSource)
        sLine = sr.ReadLine()
        Do While Not sLine Is Nothing
            If sLine.IndexOf(" = ") >= 0 Then
                sFeatures = sFeatures & sLine & vbCrLf
            End If
            sLine = sr.ReadLine()
        Loop
        GetBodyFeatures = sFeatures
    End Function

    ''' <summary>
    ''' Rebuilds the contact body as the typed notes, a CRLF, then the body's feature lines, so
    ''' editing notes keeps those lines. The flag is cleared before the attempt, so a failed save is
    ''' not retried on its own.
    ''' </summary>
    Private Sub SaveContactNotes()
        Dim sNotes As String
        Dim sFeatures As String
        Dim ioPIM As Contact

        If Not bUpdatedNotes Then Exit Sub

        bUpdatedNotes = False
        ioPIM = Nothing
        Try
            ioPIM = CType(pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact), Contact)
            sFeatures = GetBodyFeatures(ioPIM)
            ' For notes "Hello" and features "Colour = Red" plus CRLF, the body becomes "Hello",
            ' CRLF, "Colour = Red", CRLF.
            sNotes = txtNotes.Text & vbCrLf & sFeatures
            'save the notes
            ioPIM.BodyInk = StringToAsciiz(sNotes)
            ioPIM.Save()
        Catch ex As Exception
            MsgBox("Error saving contact notes: " & ex.Message)
        Finally
            ' The contact is disposed in Finally so it is released whether or not the save
            ' succeeded.
            If Not ioPIM Is Nothing Then
                ioPIM.Dispose()
                ioPIM = Nothing
            End If
        End Try
    End Sub

    Private Sub txtNotes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNotes.TextChanged
        ' bMyAction keeps RefreshForm3's own fill of the box from marking the notes as changed.
        If bMyAction Then Exit Sub
        bUpdatedNotes = True
    End Sub

    ''' <summary>
    ''' Loads the selected contact's note text into txtNotes under the bMyAction guard, then
    ''' disposes the contact whatever happens.
    ''' </summary>
    Private Sub RefreshForm3()
        'this procedure will populate the custom notes tab
        Dim sNotes As String
        Dim ioPIM As Contact

        ioPIM = Nothing
        Try
            ioPIM = CType(pOLA.GetItemFromOid(lSelItemOID, ItemType.Contact), Contact)
            sNotes = GetBodyNote(ioPIM)
            bMyAction = True
            txtNotes.Text = sNotes
            bMyAction = False

        Catch ex As Exception
            MsgBox("Error getting contact notes: " & ex.Message)
        Finally
            If Not ioPIM Is Nothing Then
                ioPIM.Dispose()
                ioPIM = Nothing
            End If
        End Try
    End Sub

    Private Sub txtDetails_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDetails.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtNotes_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNotes.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtNotes_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNotes.LostFocus
        DisableSIP(sipObj)
    End Sub

#End Region

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' The help topic is the form title plus the 1-based tab number as a string; tab index 0
        ' gives "1". The other two help menus use fixed topic names.
        ShowHelp(Me.Text, CType(Me.tabPane.SelectedIndex + 1, String))
    End Sub

    Private Sub mnu2Help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu2Help.Click
        ShowHelp("Profile", CType(Me.tabPane.SelectedIndex + 1, String))
    End Sub

    Private Sub mnu3Help_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu3Help.Click
        ShowHelp("CustomNotes", CType(Me.tabPane.SelectedIndex + 1, String))
    End Sub

End Class
