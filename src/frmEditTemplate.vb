' Edits contact templates and their features, stored in the CONTACT_TEMPLATES and
' CONTACT_TEMPLATE_DETAILS tables, through ADOCE recordsets and SQL strings. The combo box holds
' one MyList per non-deprecated template, with the name as Name and the template ID as ItemData.
' Selecting an entry fires cmbTemplate_SelectedIndexChanged, which loads the name and description
' and refills the feature list view. Feature properties are edited in a modal frmEditFeature that
' this form configures with a query and column names. Name and description edits set bTNameChanged
' and are written back when either text box loses focus or the form closes.
Option Strict Off
Option Explicit On

Imports InTheHand.Data.Adoce

Public Class frmEditTemplate

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent so the form and its controls already exist when the form
        ' is passed in.
        ResizeFormToFitScreen(Me)
        'Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Utility subroutines"

#Region "Templates"
    ''' <summary>
    ''' Inserts a placeholder "Noname" feature row for the selected template, opens it in
    ''' frmEditFeature, then reloads the list and selects the new feature. It is called from menu
    ''' handlers rather than wired to an event.
    ''' </summary>
    Private Sub btnAddFeature_Click()
        Dim tmpRecordset As Recordset
        Dim tmpForm As frmEditFeature
        Dim nretval, lFeatureID As Integer
        Dim lAppWnd As IntPtr
        Dim myTemp As MyList

        Try

            ' Every entry point checks RequestProcessesStop first and does nothing while it
            ' returns True.
            If RequestProcessesStop Then Exit Sub

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub

            ' The ID obtained here becomes both the new row's CTD_ID and the key used to reselect
            ' the feature after the dialog.
            lFeatureID = AdoGetID("SELECT * FROM CONTACT_TEMPLATE_DETAILS")

            ' Selecting by the not-yet-used ID returns an empty dynamic recordset, which serves
            ' only as a target for AddNew.
            tmpRecordset = AdoSelectDyn("SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=" & lFeatureID)

            With tmpRecordset
                .AddNew()
                .Fields("CTD_ID").Value = lFeatureID
                myTemp = cmbTemplate.SelectedItem
                .Fields("CTD_TEMPLATE_ID").Value = myTemp.ItemData
                .Fields("CTD_NAME").Value = "Noname"
                ' Defaults for a fresh feature: string type, no format, normal importance, not
                ' deprecated, with empty default value, lookup and description.
                .Fields("CTD_TYPE").Value = vbString
                .Fields("CTD_FORMAT").Value = System.DBNull.Value 'general type = no format
                .Fields("CTD_IMPORTANCE").Value = ciImpNormal
                .Fields("CTD_DEPR").Value = False
                .Fields("CTD_DATE").Value = Now
                .Fields("CTD_DEF_VALUE").Value = "" 'no value
                .Fields("CTD_LOOKUP").Value = "" 'no lookup
                .Fields("CTD_DESC").Value = "" 'no desc
                .Fields("CTD_URL").Value = 0 'no url
                .Update()
                .Close()
            End With
            tmpRecordset = Nothing
            myTemp = Nothing

            'edit feature
            lAppWnd = clsSysAPI.GetActiveWindow()
            tmpForm = New frmEditFeature

            'get setup parameters
            tmpForm.sSQL = "SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=" & lFeatureID
            tmpForm.sFldID = "CTD_ID"
            tmpForm.sFldName = "CTD_NAME"
            tmpForm.sFldType = "CTD_TYPE"
            tmpForm.sFldFormat = "CTD_FORMAT"
            tmpForm.sFldImp = "CTD_IMPORTANCE"
            tmpForm.sFldDefValue = "CTD_DEF_VALUE"
            tmpForm.sFldLookup = "CTD_LOOKUP"
            tmpForm.sFldDesc = "CTD_DESC"
            tmpForm.sFldURL = "CTD_URL"

            Call tmpForm.ShowDialog()
            tmpForm.Dispose()
            nretval = clsSysAPI.SetForegroundWindow(lAppWnd)
            clsSysAPI.SetActiveWindow(lAppWnd)

            ' The list is rebuilt because the dialog may have renamed the feature or changed its
            ' importance.
            myTemp = cmbTemplate.SelectedItem
            PopulateTemplateDetails(lstProfile, myTemp.ItemData)
            myTemp = Nothing
            SetListViewSelection(lstProfile, lFeatureID)

        Catch ex As Exception
            MsgBox("Error adding feature: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Creates a "Noname" template row and adds it to the combo box, which selects it.
    ''' </summary>
    Private Sub btnAddNewTemplate_Click()
        Dim iItemIdx, lTemplateID As Integer
        Dim oNew As MyList
        Dim sSQL As String

        Try

            If RequestProcessesStop Then Exit Sub

            ' Exits only when the name is empty and templates already exist, so the first template
            ' can be created from an empty form.
            If txtName.Text = "" And cmbTemplate.Items.Count > 0 Then Exit Sub

            lTemplateID = AdoGetID("CONTACT_TEMPLATES")
            sSQL = "INSERT INTO CONTACT_TEMPLATES(CT_ID, CT_NAME, CT_DESC, CT_DEPR) VALUES(" & lTemplateID & ", 'Noname', '', False)"
            Call AdoUpdate(sSQL)

            oNew = New MyList("Noname", lTemplateID)
            ' Items.Add returns the new index; selecting it fires
            ' cmbTemplate_SelectedIndexChanged, which loads the new row into the text boxes and an
            ' empty feature list.
            iItemIdx = cmbTemplate.Items.Add(oNew)
            cmbTemplate.SelectedIndex = iItemIdx
            oNew = Nothing

        Catch ex As Exception
            MsgBox("Error adding template: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected feature after confirmation and removes it from the list without
    ''' reloading it from the database.
    ''' </summary>
    Private Sub btnDelFeature_Click()
        Dim sMsg, sSQL As String

        Try

            If RequestProcessesStop Then Exit Sub

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub
            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub

            sMsg = "Are you sure you want to delete feature '" & GetSelectedLVI(lstProfile).Text & "'?"
            If ShowConfirm(sMsg) Then
                sSQL = "DELETE FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=" & GetSelectedLVIKey(lstProfile)
                Call AdoUpdate(sSQL)

                ' Only the first selected item is removed; the first remaining item is then
                ' selected so the list keeps a selection.
                lstProfile.Items.RemoveAt(lstProfile.SelectedIndices(0))
                If lstProfile.Items.Count <> 0 Then lstProfile.Items(0).Selected = True
            End If

        Catch ex As Exception
            MsgBox("Error deleting feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected template together with all of its features after confirmation.
    ''' </summary>
    Private Sub btnDelTemplate_Click()
        Dim lTemplateID As Integer
        Dim sMsg, sSQL As String
        Dim oTemp As MyList

        Try

            If RequestProcessesStop Then Exit Sub

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub

            oTemp = cmbTemplate.Items(cmbTemplate.SelectedIndex)
            sMsg = "Are you sure you want to delete template '" & oTemp.Name & "'?"
            If ShowConfirm(sMsg) Then
                With oTemp
                    lTemplateID = .ItemData
                End With

                ' Feature rows are deleted before the template row so no details remain pointing
                ' at a removed template.
                sSQL = "DELETE FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_TEMPLATE_ID=" & lTemplateID
                Call AdoUpdate(sSQL)

                sSQL = "DELETE FROM CONTACT_TEMPLATES WHERE CT_ID=" & lTemplateID
                Call AdoUpdate(sSQL)

                cmbTemplate.Items.RemoveAt(cmbTemplate.SelectedIndex)
                ' Selecting index 0 triggers a reload through the selection handler; when no
                ' templates remain, the fields are cleared by hand. That clearing sets
                ' bTNameChanged, but btnSaveTemplate_Click exits while nothing is selected.
                If cmbTemplate.Items.Count > 0 Then
                    cmbTemplate.SelectedIndex = 0
                Else
                    txtName.Text = ""
                    txtDesc.Text = ""
                    lstProfile.Items.Clear()
                End If
            End If

            oTemp = Nothing

        Catch ex As Exception
            MsgBox("Error deleting template: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected feature in frmEditFeature, then rebuilds the list and reselects by
    ''' lProfileID. lstProfile_SelectedIndexChanged keeps lProfileID set to the last selected
    ''' feature key.
    ''' </summary>
    Private Sub btnEditFeature_Click()
        Dim tmpForm As frmEditFeature
        Dim nretval As Integer
        Dim lAppWnd As IntPtr
        Dim curItem As MyList
        ' my own list item class declaration

        Try

            If RequestProcessesStop Then Exit Sub
            If cmbTemplate.SelectedIndex < 0 Then Exit Sub

            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub

            'edit feature
            lAppWnd = clsSysAPI.GetActiveWindow()
            tmpForm = New frmEditFeature

            'get setup parameters
            tmpForm.sSQL = "SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=" & GetSelectedLVIKey(lstProfile)
            tmpForm.sFldID = "CTD_ID"
            tmpForm.sFldName = "CTD_NAME"
            tmpForm.sFldType = "CTD_TYPE"
            tmpForm.sFldFormat = "CTD_FORMAT"
            tmpForm.sFldImp = "CTD_IMPORTANCE"
            tmpForm.sFldDefValue = "CTD_DEF_VALUE"
            tmpForm.sFldLookup = "CTD_LOOKUP"
            tmpForm.sFldDesc = "CTD_DESC"
            tmpForm.sFldURL = "CTD_URL"

            tmpForm.ShowDialog()
            tmpForm.Dispose()
            nretval = clsSysAPI.SetForegroundWindow(lAppWnd)
            clsSysAPI.SetActiveWindow(lAppWnd)

            curItem = cmbTemplate.SelectedItem
            PopulateTemplateDetails(lstProfile, curItem.ItemData)
            curItem = Nothing

            SetListViewSelection(lstProfile, lProfileID)

        Catch ex As Exception
            MsgBox("Error editing feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes txtName and txtDesc to the selected template row and refreshes its combo entry, but
    ''' only when an edit is pending.
    ''' </summary>
    Private Sub btnSaveTemplate_Click()
        Dim tmpRecordset As Recordset
        Dim sSQL As String
        Dim lTemplateID, lItemIdx As Integer
        Dim Item As MyList
        Dim replacement As MyList

        Try

            If RequestProcessesStop Then Exit Sub

            If Not bTNameChanged Then Exit Sub
            ' The flag is cleared before the remaining guards, so a save skipped for no selection
            ' or an empty name discards the pending change.
            bTNameChanged = False

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub
            If txtName.Text = "" Then Exit Sub

            Item = cmbTemplate.Items(cmbTemplate.SelectedIndex)
            lTemplateID = Item.ItemData
            Item = Nothing

            sSQL = "SELECT * FROM CONTACT_TEMPLATES WHERE CT_ID=" & lTemplateID
            tmpRecordset = AdoSelectDyn(sSQL)

            With tmpRecordset
                ' Only an existing row is updated; a missing row leaves the database untouched,
                ' but the combo entry is still renamed.
                If Not .EOF Then
                    .Fields("CT_NAME").Value = NullVal(txtName.Text, "")
                    .Fields("CT_DESC").Value = NullVal(txtDesc.Text, "")
                    .Update()
                End If
                .Close()
            End With
            tmpRecordset = Nothing

            'remove from combo
            lItemIdx = cmbTemplate.SelectedIndex
            Item = cmbTemplate.Items(lItemIdx)
            replacement = New MyList(NullVal(txtName.Text, ""), Item.ItemData)
            cmbTemplate.Items.RemoveAt(lItemIdx)
            cmbTemplate.Items.Insert(lItemIdx, replacement)
            cmbTemplate.SelectedIndex = lItemIdx
            Item = Nothing
            replacement = Nothing

        Catch ex As Exception
            MsgBox("Error saving template name: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures a template is selected, then rebuilds its feature list and restores the feature
    ''' selection from lProfileID.
    ''' </summary>
    Private Sub RefreshForm()
        If cmbTemplate.SelectedIndex < 0 And cmbTemplate.Items.Count > 0 Then
            cmbTemplate.SelectedIndex = 0
        End If

        Dim oTemp As MyList
        oTemp = cmbTemplate.Items(cmbTemplate.SelectedIndex)
        PopulateTemplateDetails(lstProfile, oTemp.ItemData)
        oTemp = Nothing
        SetListViewSelection(lstProfile, lProfileID)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Key of the last selected feature, reset to 0 whenever a different template is loaded.
    ''' </summary>
    Dim lProfileID As Integer
    ''' <summary>
    ''' Set by edits to either text box and consumed by btnSaveTemplate_Click, so a description-only
    ''' edit also saves the name.
    ''' </summary>
    Dim bTNameChanged As Boolean = False
    ''' <summary>
    ''' True while a save triggered by a lost-focus event runs, so the selection handler does not
    ''' pull focus back into txtName.
    ''' </summary>
    Dim bMyAction As Boolean = False

    Private Sub frmEditTemplate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tmpRecordset As Recordset
        Dim oTemp As MyList
        Dim lItemIndex, lSelectIdx As Integer
        Dim sSQL As String

        Try

            With lstProfile
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                ' Columns take 60% and 33% of the list width; for example, a width of 200 gives
                ' 120 and 66. The third column has zero width and carries the feature ID.
                .Columns.Add(New ColHeader("Feature", CInt(lstProfile.Width * 6 / 10), HorizontalAlignment.Left, False, 1))
                .Columns.Add(New ColHeader("Importance", CInt(lstProfile.Width * 3.3 / 10), HorizontalAlignment.Left, False, 1))
                'new in version 1.5.3
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, 2))
            End With

            Me.BackColor = clrEditable3

            cmbTemplate.Items.Clear()
            sSQL = "SELECT * FROM CONTACT_TEMPLATES ORDER BY CT_NAME"
            tmpRecordset = AdoSelect(sSQL)
            lSelectIdx = -1
            Do While Not tmpRecordset.EOF
                ' Deprecated templates are skipped, so they never appear in the combo box.
                If Not tmpRecordset.Fields("CT_DEPR").Value Then
                    oTemp = New MyList(tmpRecordset.Fields("CT_NAME").Value, tmpRecordset.Fields("CT_ID").Value)
                    lItemIndex = cmbTemplate.Items.Add(oTemp)
                    ' Adding items leaves SelectedIndex at -1, so this test stays true throughout
                    ' the loop. If names repeat, each later match overwrites lSelectIdx and the
                    ' last one wins.
                    If cmbTemplate.SelectedIndex < 0 AndAlso oTemp.Name = sCurTemplate Then lSelectIdx = lItemIndex
                End If
                tmpRecordset.MoveNext()
            Loop
            tmpRecordset.Close()
            tmpRecordset = Nothing

            ' Falls back to the first template when none matches sCurTemplate.
            If lSelectIdx < 0 And cmbTemplate.Items.Count > 0 Then lSelectIdx = 0
            ' Setting SelectedIndex fires the selection handler, which fills the fields and the
            ' list; with no templates, the form is cleared instead.
            If cmbTemplate.SelectedIndex < 0 And lSelectIdx >= 0 Then
                cmbTemplate.SelectedIndex = lSelectIdx
            Else
                txtName.Text = ""
                txtDesc.Text = ""
                lstProfile.Items.Clear()
            End If

            ' Runs after the selection handler, so the list starts with the feature selection
            ' reset.
            lProfileID = 0
            SetListViewSelection(lstProfile, lProfileID)

        Catch ex As Exception
            MsgBox("Error loading template screen: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Menu items route to the same routines as the buttons so each action has one implementation.
    ''' </summary>
    Private Sub mnuTemplateAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTemplateAdd.Click
        'add a new template
        btnAddNewTemplate_Click()
    End Sub

    Private Sub mnuTemplateDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTemplateDel.Click
        'delete template
        btnDelTemplate_Click()
    End Sub

    Private Sub mnuFeatureEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeatureEdit.Click
        'edit the feature properties
        btnEditFeature_Click()
    End Sub

    Private Sub mnuFeatureAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeatureAdd.Click
        'add new feature
        btnAddFeature_Click()
    End Sub

    Private Sub mnuFeatureDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFeatureDel.Click
        btnDelFeature_Click()
    End Sub

    ''' <summary>
    ''' Loads the selected template's name, description and features, and records its name in
    ''' sCurTemplate so the form reopens on it.
    ''' </summary>
    Private Sub cmbTemplate_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplate.SelectedIndexChanged
        Dim tmpRecordset As Recordset
        Dim sSQL As String
        Dim oTemp As MyList

        Try

            If cmbTemplate.SelectedIndex < 0 Then Exit Sub
            oTemp = cmbTemplate.Items(cmbTemplate.SelectedIndex)
            sCurTemplate = oTemp.Name
            sSQL = "SELECT * FROM CONTACT_TEMPLATES WHERE CT_ID=" & oTemp.ItemData
            tmpRecordset = AdoSelect(sSQL)
            If Not tmpRecordset.EOF Then

                txtName.Text = tmpRecordset.Fields("CT_NAME").Value
                If Not IsDBNull(tmpRecordset.Fields("CT_DESC").Value) Then
                    txtDesc.Text = tmpRecordset.Fields("CT_DESC").Value
                Else
                    txtDesc.Text = ""
                End If

            Else
                txtName.Text = ""
                txtDesc.Text = ""
            End If
            ' Loading the text boxes fires their TextChanged handlers, so the flag is reset
            ' afterwards to avoid a needless save.
            bTNameChanged = False

            ' Skipped during a save started by a lost-focus event; otherwise the name text is
            ' selected and focused so it can be typed over.
            If Not bMyAction Then
                'in case of doubletap, select all
                txtName.SelectionStart = 0
                txtName.SelectionLength = Len(txtName.Text)
                txtName.Focus()
            End If

            tmpRecordset.Close()
            tmpRecordset = Nothing
            PopulateTemplateDetails(lstProfile, oTemp.ItemData)

            oTemp = Nothing

            lProfileID = 0
            SetListViewSelection(lstProfile, lProfileID)

        Catch ex As Exception
            MsgBox("Error selecting template: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Context-menu entries for the combo box and the list reuse the same routines.
    ''' </summary>
    Private Sub mnuCmbTemplateAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCmbTemplateAdd.Click
        btnAddNewTemplate_Click()
    End Sub

    Private Sub mnuCmbTemplateDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCmbTemplateDel.Click
        btnDelTemplate_Click()
    End Sub

    Private Sub mnuListFeatureEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListFeatureEdit.Click
        btnEditFeature_Click()
    End Sub

    Private Sub mnuListFeatureNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListFeatureNew.Click
        btnAddFeature_Click()
    End Sub

    Private Sub mnuListFeatureDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListFeatureDel.Click
        btnDelFeature_Click()
    End Sub

    ''' <summary>
    ''' Closing is cancelled while RequestProcessesStop returns True; otherwise pending name or
    ''' description edits are saved.
    ''' </summary>
    Private Sub frmEditTemplate_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Try

            If RequestProcessesStop Then
                e.Cancel = True
                Exit Sub
            End If

            'focus on the listview to trigger save for title/desc textbox
            lstProfile.Focus()

            'save template if changed
            btnSaveTemplate_Click()

        Catch ex As Exception
            MsgBox("Error closing template screen: " & ex.Message)
        End Try
    End Sub

    Private Sub lstProfile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProfile.SelectedIndexChanged

        Try
            If lstProfile.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() Then Exit Sub
            ' The key is kept so selections can be restored after the list is rebuilt.
            lProfileID = GetSelectedLVIKey(lstProfile)
        Catch ex As Exception
            MsgBox("Error selecting feature: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Activating an item opens the same edit dialog as the edit command.
    ''' </summary>
    Private Sub lstProfile_ItemActivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstProfile.ItemActivate
        'activate edit feature button just to avoid code duplication
        btnEditFeature_Click()
    End Sub

    Private Sub lstProfile_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstProfile.ColumnClick
        SortListOnColumn(lstProfile, e.Column)
    End Sub

    'title changed
    Private Sub txtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        ' Either text box marks the template as changed; the save always writes both fields.
        bTNameChanged = True
    End Sub

    'description changed
    Private Sub txtDesc_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        bTNameChanged = True
    End Sub

    'save template name
    Private Sub txtDesc_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.LostFocus
        ' The input panel is enabled in each text box's GotFocus handler and disabled again when
        ' focus leaves.
        DisableSIP(sipObj)

        ' bMyAction brackets the save so the reselection it causes does not refocus txtName while
        ' focus is moving away.
        bMyAction = True
        Call btnSaveTemplate_Click()
        bMyAction = False
    End Sub

    Private Sub txtName_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.LostFocus
        DisableSIP(sipObj)

        bMyAction = True
        Call btnSaveTemplate_Click()
        bMyAction = False
    End Sub

    Private Sub txtDesc_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDesc.GotFocus

        EnableSIP(sipObj)

    End Sub

    Private Sub txtName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' Help is looked up by the form's caption.
        ShowHelp(Me.Text, "")
    End Sub
End Class
