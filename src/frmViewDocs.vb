' Shows the document records for one parent in a list, and lets the user add, relink, describe,
' open and delete them. The caller sets the public table name, field names, select SQL and parent
' value, and Load then calls QueryRS to fill the list. Selecting an item loads its row into txtURL
' and txtDesc and stores its id in lDocID, which every later action works on. Text edits set
' bUpdated, and SaveAsNeeded writes them back before browse, add, delete, view, selection change
' and close, and whenever either text box loses focus.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms.Form
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports InTheHand.Data
Imports InTheHand.Data.Adoce

Public Class frmViewDocs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ResizeFormToFitScreen runs after InitializeComponent, so the controls it resizes already
    ''' exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' sDocSQL feeds both the list and the recordset that new rows are added through; the field and
    ''' table names below are pasted straight into the SQL text.
    ''' </summary>
    Public sDocSQL As String
    Public sDocTable As String
    Public sDocFldID As String
    Public sDocFldURL As String
    Public sDocFldDate As String
    Public sDocFldDesc As String
    Public sDocFldParent As String
    ''' <summary>
    ''' Written into the parent field of each row that btnNewDoc_Click inserts.
    ''' </summary>
    Public lDocValParent As Integer
    ''' <summary>
    ''' Dirty flag. Each TextChanged sets it, including changes the code makes itself, so handlers
    ''' that fill the boxes clear it again afterwards.
    ''' </summary>
    Private bUpdated As Boolean
    ''' <summary>
    ''' RefreshForm reloads the list only while this is True. QueryRS sets it, and closing or
    ''' ResetInited clears it.
    ''' </summary>
    Private bInited As Boolean
    ''' <summary>
    ''' Id of the record shown in the text boxes; set to 0 once the last item is deleted.
    ''' </summary>
    Private lDocID As Integer

#Region "Private methods"

    ''' <summary>
    ''' Points the selected record at a new file picked in frmChooseFile, whose result comes back
    ''' through sChosenText. The active window is saved and restored around the dialog. The database
    ''' is not written here: setting txtURL.Text marks the form dirty, so SaveAsNeeded stores the
    ''' path later.
    ''' </summary>
    Private Sub btnBrowse_Click()
        Try
            If RequestProcessesStop Then Exit Sub
            If lstDocs.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            Dim hTarget As IntPtr
            Dim frmChoose As frmChooseFile
            Dim iRow As Integer
            Dim iResult As Integer
            Dim lvi As ListViewItem
            Dim sFile As String
            hTarget = clsSysAPI.GetActiveWindow
            frmChoose = New frmChooseFile
            frmChoose.ShowDialog()
            frmChoose.Dispose()
            frmChoose = Nothing
            If sChosenText = "" Then Exit Sub
            sFile = sChosenText
            iResult = clsSysAPI.SetForegroundWindow(hTarget)
            clsSysAPI.SetActiveWindow(hTarget)
            ' A path already in the list ends the method without any change.
            For iRow = 0 To lstDocs.Items.Count - 1
                If lstDocs.Items.Item(iRow).Text = sFile Then Exit Sub
            Next iRow
            txtURL.Text = sFile
            lvi = GetSelectedLVI(lstDocs)
            If Not lvi Is Nothing Then
                lvi.Text = sFile
            End If
            lvi = Nothing
        Catch ex As Exception
            MsgBox("Error browsing document: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the row for lDocID once the user confirms. The list item goes too, and the first
    ''' remaining item is selected, which raises SelectedIndexChanged and loads that row.
    ''' </summary>
    Private Sub btnDeleteDoc_Click()
        Try
            If RequestProcessesStop Then Exit Sub
            If lstDocs.SelectedIndices.Count = 0 Then Exit Sub
            SaveAsNeeded()
            Dim sConfirm As String
            Dim sSQL As String
            sConfirm = "Are you sure you want to delete document '" & txtURL.Text & "'?"
            If ShowConfirm(sConfirm) Then
                sSQL = "DELETE FROM " & sDocTable & _
                    " WHERE " & sDocFldID & "=" & lDocID
                AdoUpdate(sSQL)
                txtURL.Text = ""
                txtDesc.Text = ""
                ' Clearing the boxes above fired TextChanged. Without this reset, the next
                ' SaveAsNeeded would see an empty URL and issue a DELETE for lDocID again.
                bUpdated = False
                lstDocs.Items.RemoveAt(lstDocs.SelectedIndices.Item(0))
                If lstDocs.Items.Count <> 0 Then
                    lstDocs.Items(0).Selected = True
                Else
                    lDocID = 0
                End If
            End If
        Catch ex As Exception
            MsgBox("Error deleting document: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Inserts a record for a chosen file that is not yet listed. It gets a new id from AdoGetID,
    ''' the parent value, the file path, the current time and a blank description. The list is then
    ''' reloaded and the new id selected, which loads it into the text boxes.
    ''' </summary>
    Private Sub btnNewDoc_Click()
        Try
            If RequestProcessesStop Then Exit Sub
            SaveAsNeeded()
            Dim rs As Recordset
            Dim frmChoose As frmChooseFile
            Dim hTarget As IntPtr
            Dim iRow As Integer
            Dim iResult As Integer
            Dim sFile As String
            hTarget = clsSysAPI.GetActiveWindow
            frmChoose = New frmChooseFile
            frmChoose.ShowDialog()
            frmChoose.Dispose()
            frmChoose = Nothing
            If sChosenText = "" Then Exit Sub
            sFile = sChosenText
            iResult = clsSysAPI.SetForegroundWindow(hTarget)
            clsSysAPI.SetActiveWindow(hTarget)
            For iRow = 0 To lstDocs.Items.Count - 1
                If lstDocs.Items.Item(iRow).Text = sFile Then Exit Sub
            Next iRow
            rs = AdoSelectDyn(sDocSQL)
            rs.AddNew()
            lDocID = AdoGetID(sDocTable)
            rs.Fields(sDocFldID).Value = lDocID
            rs.Fields(sDocFldParent).Value = lDocValParent
            rs.Fields(sDocFldURL).Value = sFile
            rs.Fields(sDocFldDate).Value = Now
            rs.Fields(sDocFldDesc).Value = ""
            rs.Update()
            rs.Close()
            rs = Nothing
            PopulateDocsList(lstDocs, sDocSQL, sDocFldID, sDocFldURL, sDocFldDate, sDocFldDesc)
            SetListViewSelection(lstDocs, CStr(lDocID))
            txtURL.Focus()
            txtURL.SelectionStart = 0
            txtURL.SelectionLength = Len(txtURL.Text)
            ' If the new row did not load into txtURL, marking the form dirty with an empty URL
            ' makes the next SaveAsNeeded delete that row.
            If txtURL.Text = "" Then
                bUpdated = True
            End If
        Catch ex As Exception
            MsgBox("Error adding document: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the stored path with ShellExec, then raises this form again. Nothing happens without a
    ''' selection or a path.
    ''' </summary>
    Private Sub btnViewDoc_Click()
        Try
            If RequestProcessesStop Then Exit Sub
            If lstDocs.SelectedIndices.Count = 0 Then Exit Sub
            If txtURL.Text = "" Then Exit Sub
            SaveAsNeeded()
            ShellExec(txtURL.Text, "")
            Me.BringToFront()
        Catch ex As Exception
            MsgBox("Error displaying document: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the boxes and, only after initialisation, reloads the list and reselects lDocID.
    ''' </summary>
    Private Sub RefreshForm()
        txtURL.Text = ""
        txtDesc.Text = ""
        bUpdated = False
        If bInited Then
            PopulateDocsList(lstDocs, sDocSQL, sDocFldID, sDocFldURL, sDocFldDate, sDocFldDesc)
            SetListViewSelection(lstDocs, CStr(lDocID))
        End If
    End Sub

    ''' <summary>
    ''' Closing is cancelled while RequestProcessesStop is True. Focusing the list first pulls focus
    ''' off a text box, so its LostFocus save runs before the explicit SaveAsNeeded.
    ''' </summary>
    Private Sub frmViewDocs_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            If RequestProcessesStop Then
                e.Cancel = True
                Exit Sub
            End If
            lstDocs.Focus()
            SaveAsNeeded()
            bInited = False
        Catch ex As Exception
            MsgBox("Error closing documents screen: " & ex.Message)
        End Try
    End Sub
    Private Sub frmViewDocs_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            With lstDocs
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                ' URL takes 99% of the width. Date and ID get width 0, so they are hidden but
                ' still hold the date and key values.
                .Columns.Add(New ColHeader("URL", CInt(.Width * 9.9 / 10), HorizontalAlignment.Left, True, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Date", .Width * 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With
            Me.BackColor = clrEditable3
            bUpdated = False
            bInited = False
            QueryRS()
        Catch ex As Exception
            MsgBox("Error loading documents screen: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Does nothing unless bUpdated is set. The flag is cleared before the write, so nested calls
    ''' from LostFocus, or a failed write, do not repeat it. An empty URL deletes the lDocID row.
    ''' Otherwise the URL, description and date are updated if the row exists, and the matching list
    ''' item's caption is synced.
    ''' </summary>
    Private Sub SaveAsNeeded()
        If Not bUpdated Then Exit Sub
        bUpdated = False
        Dim sSQL As String
        Dim rs As Recordset
        Dim lvi As ListViewItem
        If txtURL.Text = "" Then
            sSQL = "DELETE FROM " & sDocTable & _
                " WHERE " & sDocFldID & "=" & lDocID
            AdoUpdate(sSQL)
        Else
            sSQL = "SELECT * FROM " & sDocTable & _
                 " WHERE " & sDocFldID & "=" & lDocID
            rs = AdoSelectDyn(sSQL)
            If Not rs.EOF Then
                rs.Fields(sDocFldURL).Value = txtURL.Text
                rs.Fields(sDocFldDesc).Value = txtDesc.Text
                rs.Fields(sDocFldDate).Value = Now
                rs.Update()
            End If
            rs.Close()
            rs = Nothing
            lvi = GetListViewItem(lstDocs, CStr(lDocID))
            If Not lvi Is Nothing Then
                lvi.Text = txtURL.Text
            End If
            lvi = Nothing
        End If
    End Sub

#End Region

#Region "Public methods"

    ''' <summary>
    ''' Public entry point: fills the list, reselects lDocID and marks the form initialised. An
    ''' empty list opens the add-document flow at once, so the file chooser appears.
    ''' </summary>
    Public Sub QueryRS()
        PopulateDocsList(lstDocs, sDocSQL, sDocFldID, sDocFldURL, sDocFldDate, sDocFldDesc)
        SetListViewSelection(lstDocs, CStr(lDocID))
        bUpdated = False
        bInited = True
        If lstDocs.Items.Count = 0 Then
            btnNewDoc_Click()
        End If
    End Sub
    ''' <summary>
    ''' Any description change, typed or assigned, marks the form dirty.
    ''' </summary>
    Private Sub txtDesc_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDesc.TextChanged
        bUpdated = True
    End Sub

    Private Sub txtURL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtURL.TextChanged
        bUpdated = True
    End Sub
    ''' <summary>
    ''' Stops RefreshForm from reloading until QueryRS runs again.
    ''' </summary>
    Public Sub ResetInited()
        bInited = False
    End Sub
#End Region

    ''' <summary>
    ''' Menu and list events all route to the same handlers as the buttons.
    ''' </summary>
    Private Sub mnuView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuView.Click
        btnViewDoc_Click()
    End Sub

    Private Sub mnuAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAdd.Click
        btnNewDoc_Click()
    End Sub

    Private Sub mnuRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRemove.Click
        btnDeleteDoc_Click()
    End Sub

    ''' <summary>
    ''' An event with nothing selected is ignored. Pending edits are saved before lDocID changes, so
    ''' they go to the previous record and not to the new one.
    ''' </summary>
    Private Sub lstDocs_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDocs.SelectedIndexChanged
        Try
            If lstDocs.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop Then
                Exit Sub
            End If
            SaveAsNeeded()
            Dim rs As Recordset
            Dim sSQL As String
            lDocID = GetSelectedLVIKey(lstDocs)
            sSQL = "SELECT * FROM " & sDocTable & _
                " WHERE " & sDocFldID & "=" & lDocID
            rs = AdoSelect(sSQL)
            If Not rs.EOF Then
                txtURL.Text = rs.Fields(sDocFldURL).Value
                ' A null description is shown as blank. The URL field is assigned without a null
                ' check.
                If Not IsDBNull(rs.Fields(sDocFldDesc).Value) Then
                    txtDesc.Text = rs.Fields(sDocFldDesc).Value
                Else
                    txtDesc.Text = ""
                End If
            Else
                txtURL.Text = ""
                txtDesc.Text = ""
            End If
            rs.Close()
            rs = Nothing
            txtURL.SelectionStart = 0
            txtURL.SelectionLength = Len(txtURL.Text)
            txtURL.Focus()
            ' Filling the boxes above fired TextChanged, so the dirty flag is reset; otherwise the
            ' loaded values would be written straight back.
            bUpdated = False
        Catch ex As Exception
            MsgBox("Error selecting document: " & ex.Message)
        End Try
    End Sub

    Private Sub btnBrowse_Click1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowse.Click
        btnBrowse_Click()
    End Sub

    ''' <summary>
    ''' Leaving either text box saves any pending edit.
    ''' </summary>
    Private Sub txtDesc_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDesc.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As Exception
            MsgBox("Error saving description: " & ex.Message)
        End Try
    End Sub

    Private Sub txtURL_LostFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtURL.LostFocus
        Try
            SaveAsNeeded()
        Catch ex As Exception
            MsgBox("Error saving document URL: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuListView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListView.Click
        btnViewDoc_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListNew.Click
        btnNewDoc_Click()
    End Sub

    Private Sub mnuListRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListRemove.Click
        btnDeleteDoc_Click()
    End Sub

    ''' <summary>
    ''' Activating an item opens its document, like the View command.
    ''' </summary>
    Private Sub lstDocs_ItemActivate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstDocs.ItemActivate
        btnViewDoc_Click()
    End Sub

    ''' <summary>
    ''' Sorts by the clicked column, including the hidden Date and ID columns.
    ''' </summary>
    Private Sub lstDocs_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lstDocs.ColumnClick
        SortListOnColumn(lstDocs, eventArgs.Column)
    End Sub

    Private Sub txtDesc_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDesc.GotFocus

    End Sub

    Private Sub txtURL_GotFocus(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtURL.GotFocus

    End Sub

    ''' <summary>
    ''' Help is looked up by the form caption.
    ''' </summary>
    Private Sub mnuHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub
End Class
