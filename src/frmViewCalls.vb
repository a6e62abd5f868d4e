' Lists the calls that belong to one parent record in a list view and lets the user create, edit,
' close, delete and open them as file notes. The caller must fill the public SQL, table and
' field-name fields and lCallValParent before the form loads, because Load calls QueryRS with
' them. Selecting a row loads that record's subject, note and file path into the text boxes, and
' its ID into lCallID. Typing sets bUpdated, and SaveNoteAsNeeded writes the edits back before the
' selection changes, when a text box loses focus and when the form closes. The editing actions
' call RequestProcessesStop first and give up when it returns True.
Imports ADOCE = InTheHand.Data.Adoce

Public Class frmViewCalls
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The file-note button is built here after InitializeComponent, with its picture taken
        ' from an embedded resource. Its click opens the selected call's note through
        ' btnViewDoc_Click.
        imgButViewFile = New ImageButton
        With imgButViewFile
            .Image = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SolviRa.notefile.gif"))
            .Location = New System.Drawing.Point(211, 116)
            .Size = New System.Drawing.Size(22, 22)
            AddHandler .Click, AddressOf btnViewDoc_Click
        End With
        Me.Controls.Add(imgButViewFile)
        modLayout.ResizeFormToFitScreen(Me)
        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    ' The SQL statement to use in a dynamic recordset
    Public sCallSQL As String
    ' Fields names
    Public sCallTable As String
    ''' <summary>
    ''' These names are pasted straight into the SQL built below and used as recordset field keys,
    ''' so each must name a column of sCallTable.
    ''' </summary>
    Public sCallFldID As String
    Public sCallFldSubject As String
    Public sCallFldDate As String
    Public sCallFldNote As String
    Public sCallFldFile As String
    Public sCallFldOpen As String
    Public sCallFldParent As String
    ''' <summary>
    ''' Written into the parent field of every call that btnNewCall_Click creates.
    ''' </summary>
    Public lCallValParent As Integer
    ''' <summary>
    ''' True when the subject or note text has changed since the last load or save; SaveNoteAsNeeded
    ''' writes only while it is set.
    ''' </summary>
    Private bUpdated As Boolean
    ''' <summary>
    ''' Set by QueryRS. RefreshForm rebuilds the list only while this is True, and closing or
    ''' ResetInited clears it.
    ''' </summary>
    Private bInited As Boolean
    ''' <summary>
    ''' ID of the call shown in the text boxes; it becomes 0 after the last call is deleted.
    ''' </summary>
    Private lCallID As Integer
    ''' <summary>
    ''' Path of the call's file note, read from sCallFldFile; DBNull or Nothing means the call is a
    ''' text note only.
    ''' </summary>
    Private vNoteFile As Object
    Friend WithEvents imgButViewFile As ImageButton
    ''' <summary>
    ''' Fills the list from sCallSQL and reselects lCallID. When the list comes back empty it
    ''' creates a new call at once, so the user starts with a row to edit.
    ''' </summary>
    Public Sub QueryRS()
        PopulateCallsList(lstListNotes, sCallSQL, sCallFldID, sCallFldSubject, sCallFldDate, sCallFldOpen, sCallFldFile)
        SetListViewSelection(lstListNotes, CStr(lCallID))
        bUpdated = False
        bInited = True
        If lstListNotes.Items.Count = 0 Then
            btnNewCall_Click()
        End If
    End Sub
    ''' <summary>
    ''' A call whose Open column starts with "Y" is only closed: its open field is set to False and
    ''' its row gets the closed icon and "No". A call that is already closed is deleted from the
    ''' table, its note file is removed from disk when one is recorded, its row is removed and the
    ''' first remaining row is selected.
    ''' </summary>
    Private Sub btnDeleteCall_Click()
        ' Delete the selected note (after confirmation)
        Try
            If RequestProcessesStop() Then Exit Sub
            If lstListNotes.SelectedIndices.Count = 0 Then Exit Sub
            ' Pending edits are saved first, so the confirmation message shows the subject as it
            ' was stored.
            SaveNoteAsNeeded()
            Dim sDeleteMsg As String
            Dim bDeleteNote As Boolean
            'determine whether we should close or delete
            If Mid(lstListNotes.Items.Item(lstListNotes.SelectedIndices(0)).SubItems(2).Text, 1, 1) = "Y" Then
                'call is open, so we want to close instead of delete
                sDeleteMsg = "Are you sure you want to close call '" & txtSubject.Text & "'?"
                bDeleteNote = False
            Else
                'call is closed, so delete
                sDeleteMsg = "Are you sure you want to delete call '" & txtSubject.Text & "'?"
                bDeleteNote = True
            End If
            If ShowConfirm(sDeleteMsg) Then
                Dim sSQL As String
                If bDeleteNote Then
                    txtSubject.Text = ""
                    txtNote.Text = ""
                    bUpdated = False
                    ' lCallID was set when the row was selected, so it identifies the record to
                    ' remove.
                    sSQL = "DELETE FROM " & sCallTable & " WHERE " & sCallFldID & "=" & CStr(lCallID)
                    AdoUpdate(sSQL)
                    ' The checks run in order (DBNull, then an empty path, then a missing file),
                    ' so only a file that exists is deleted.
                    If Not IsDBNull(vNoteFile) Then
                        If Len(vNoteFile) > 0 Then
                            If IO.File.Exists(vNoteFile) Then
                                IO.File.Delete(vNoteFile)
                            End If
                        End If
                    End If
                    lstListNotes.Items.RemoveAt(lstListNotes.SelectedIndices(0))
                    ' Selecting the first row loads it into the text boxes through the selection
                    ' handler; when no rows remain, lCallID is cleared instead.
                    If lstListNotes.Items.Count <> 0 Then
                        lstListNotes.Items(0).Selected = True
                    Else
                        lCallID = 0
                    End If
                Else
                    ' doing a "delete" on an opened note actually closes it
                    Dim rsCu As ADOCE.Recordset
                    ' The ID is read again from the selected row before the record is updated.
                    lCallID = CInt(GetSelectedLVIKey(lstListNotes))
                    sSQL = "SELECT * FROM " & sCallTable & " WHERE " & sCallFldID & "=" & CStr(lCallID)
                    rsCu = AdoSelectDyn(sSQL)
                    ' When the record is not found, nothing is written, but the list row is still
                    ' marked closed below.
                    If Not rsCu.EOF Then
                        rsCu.Fields(sCallFldOpen).Value = False
                        rsCu.Update()
                    End If
                    rsCu.Close()
                    rsCu = Nothing
                    Dim lvi As ListViewItem
                    lvi = GetListViewItem(lstListNotes, CStr(lCallID))


                    'close the item in the listview
                    If Not lvi Is Nothing Then
                        With lvi
                            lvi.ImageIndex = ciIconCallClosed
                            .SubItems(2).Text = "No"
                        End With
                        lvi = Nothing
                    End If
                End If
            End If
        Catch excError As Exception
            MsgBox("Error deleting call: " & excError.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Appends a row through the recordset over sCallSQL, with its ID from AdoGetID, the open flag
    ''' True and the placeholder subject "NoSubject". It then rebuilds the whole list, selects the
    ''' new row, and highlights the subject text so typing replaces it.
    ''' </summary>
    Private Sub btnNewCall_Click()
        ' Create a new note of type TEXT, write it to the db, set the current
        ' note ID to the new note ID, and focus on it in the listview.
        Try
            If RequestProcessesStop() Then Exit Sub
            ' The current call's edits must be saved before lCallID is replaced by the new ID.
            SaveNoteAsNeeded()
            Dim rsCu As ADOCE.Recordset
            rsCu = AdoSelectDyn(sCallSQL)
            rsCu.AddNew()
            lCallID = AdoGetID(sCallTable)
            rsCu.Fields(sCallFldID).Value = lCallID
            rsCu.Fields(sCallFldParent).Value = lCallValParent
            rsCu.Fields(sCallFldSubject).Value = "NoSubject"
            rsCu.Fields(sCallFldDate).Value = Now
            rsCu.Fields(sCallFldNote).Value = ""
            rsCu.Fields(sCallFldOpen).Value = True
            rsCu.Update()
            rsCu.Close()
            rsCu = Nothing
            PopulateCallsList(lstListNotes, sCallSQL, sCallFldID, sCallFldSubject, sCallFldDate, sCallFldOpen, sCallFldFile)
            SetListViewSelection(lstListNotes, CStr(lCallID))
            txtSubject.Focus()
            txtSubject.SelectionStart = 0
            txtSubject.SelectionLength = Len(txtSubject.Text)
        Catch excError As Exception
            MsgBox("Error creating call: " & excError.Message)
        End Try
    End Sub
    Private Sub btnViewNote_Click()
        ' user probably hit return on a note - if it's a text note, then focus to it.  If it's
        ' a file note, then show it.  Come up with both options.
        Try
            If RequestProcessesStop() Then Exit Sub
            ' Both tests are needed: one catches a database null and the other a value that was
            ' never loaded.
            If IsDBNull(vNoteFile) Or vNoteFile Is Nothing Then
                txtNote.Focus()
            Else
                btnViewDoc_Click()
            End If
        Catch excError As Exception
            MsgBox("Error showing note: " & excError.Message)
        End Try

    End Sub
    Private Sub btnViewDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        btnViewDoc_Click()
    End Sub
    ''' <summary>
    ''' A text note is first turned into a file note. A new name from GetNewFileNoteName is stored
    ''' in the file field together with the current text and date, and the row gets the file-note
    ''' icon. After that, ShowFileNote opens the path held in vNoteFile.
    ''' </summary>
    Private Sub btnViewDoc_Click()
        ' Show (possibly convert) the note selected in a notepad window
        Try

            If RequestProcessesStop() Then Exit Sub
            If lstListNotes.SelectedIndices.Count = 0 Then Exit Sub
            SaveNoteAsNeeded()
            ' if it's currently a text note, then write it out to a file note based on a temp filename
            If IsDBNull(vNoteFile) Or vNoteFile Is Nothing Then
                If txtNote.Text = "" Then
                    txtNote.Text = "<text note>"
                End If
                Dim rsCu As ADOCE.Recordset
                Dim sSQL As String = "SELECT * FROM " & sCallTable & " WHERE " & sCallFldID & "=" & CStr(lCallID)
                rsCu = AdoSelectDyn(sSQL)
                If Not rsCu.EOF Then
                    rsCu.Fields(sCallFldDate).Value = Now
                    vNoteFile = GetNewFileNoteName()
                    rsCu.Fields(sCallFldFile).Value = vNoteFile
                    rsCu.Fields(sCallFldNote).Value = txtNote.Text
                    rsCu.Update()
                End If
                rsCu.Close()
                rsCu = Nothing
                ' The placeholder assignment above fired TextChanged, but the update has already
                ' stored the text. Clearing the flag stops SaveNoteAsNeeded from writing it again.
                bUpdated = False
                'Put a display icon on it.
                Dim lvi As ListViewItem
                lvi = GetListViewItem(lstListNotes, CStr(lCallID))


                If Not lvi Is Nothing Then
                    lvi.ImageIndex = ciIconNoteFile
                    lvi = Nothing
                End If
            End If
            ShowFileNote(vNoteFile)
            ' Returns this form to the front after ShowFileNote.
            Me.BringToFront()
        Catch excError As Exception
            MsgBox("Error showing note: " & excError.Message)
        End Try

    End Sub
    Private Sub RefreshForm()
        'After deletion of child objects, need to just reset the form...
        txtSubject.Text = ""
        txtNote.Text = ""
        bUpdated = False
        ' The list is rebuilt only when QueryRS has filled it since the last close or ResetInited.
        If bInited Then
            PopulateCallsList(lstListNotes, sCallSQL, sCallFldID, sCallFldSubject, sCallFldDate, sCallFldOpen, sCallFldFile)
            SetListViewSelection(lstListNotes, CStr(lCallID))
        End If
    End Sub
    ''' <summary>
    ''' The close is cancelled when RequestProcessesStop returns True. Otherwise focus moves to the
    ''' list, which fires a text box's LostFocus save when one had focus. The explicit save then
    ''' covers the other case, and because the flag is cleared after a save, nothing is written
    ''' twice.
    ''' </summary>
    Private Sub frmViewCalls_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            If RequestProcessesStop() Then
                e.Cancel = True
                Exit Sub
            End If
            lstListNotes.Focus()
            SaveNoteAsNeeded()
            bInited = False
        Catch excError As Exception
            MsgBox("Error closing calls screen: " & excError.Message)
        End Try

    End Sub

    Private Sub frmViewCalls_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With lstListNotes
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                ' Widths are fractions of the list width, 40%, 39% and 20%; a 200-pixel list gives
                ' 80, 78 and 40. The ID column has width 0, so it stays hidden.
                .Columns.Add(New ColHeader("Subject", .Width * 4 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Date", .Width * 3.9 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("Open", .Width * 2 / 10, HorizontalAlignment.Left, True, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With
            Me.BackColor = clrEditable3
            bUpdated = False
            bInited = False
            ' Both flags are reset just before QueryRS, which sets bInited again.
            QueryRS()
        Catch excError As Exception
            MsgBox("Error loading calls screen: " & excError.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This also fires when code loads a call into the box; the selection handler clears the flag
    ''' afterwards.
    ''' </summary>
    Private Sub txtNote_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.TextChanged
        bUpdated = True
    End Sub
    Private Sub txtSubject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.TextChanged
        bUpdated = True
    End Sub
    ''' <summary>
    ''' Writes the subject, the note and the current time to record lCallID, then copies the subject
    ''' into the list row's text. The file field is left unchanged. The flag is cleared before
    ''' anything else, and with no row selected the method returns without writing.
    ''' </summary>
    Private Sub SaveNoteAsNeeded()
        If Not bUpdated Then
            Exit Sub
        End If
        bUpdated = False
        If lstListNotes.SelectedIndices.Count = 0 Then
            Exit Sub
        End If
        Dim rsCu As ADOCE.Recordset
        Dim sSQL As String = "SELECT * FROM " & sCallTable & " WHERE " & sCallFldID & "=" & CStr(lCallID)
        rsCu = AdoSelectDyn(sSQL)
        ' When the record is not found, nothing is written, but the list row text is still
        ' updated.
        If Not rsCu.EOF Then
            rsCu.Fields(sCallFldSubject).Value = txtSubject.Text
            rsCu.Fields(sCallFldDate).Value = Now
            '''''NOTE THAT WE'RE ALLOWING US NOT TO HAVE A NOTE FILE BUT JUST TO KEEP IT IN A NOTE.
            rsCu.Fields(sCallFldNote).Value = txtNote.Text
            rsCu.Update()
        End If
        rsCu.Close()
        rsCu = Nothing
        'Update the listview entry text
        Dim lvi As ListViewItem
        lvi = GetListViewItem(lstListNotes, CStr(lCallID))


        If Not lvi Is Nothing Then lvi.Text = txtSubject.Text
        lvi = Nothing

    End Sub
    ''' <summary>
    ''' Clearing bInited makes RefreshForm skip rebuilding until QueryRS runs again.
    ''' </summary>
    Public Sub ResetInited()
        'We set bInited to false if we leave the screen - means the screen will get repopulated each time
        bInited = False

    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        btnNewCall_Click()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        btnDeleteCall_Click()
    End Sub

    Private Sub lstListNotes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListNotes.SelectedIndexChanged
        Try
            ' The event also fires while nothing is selected, for example between one row being
            ' deselected and the next being selected; that case is ignored.
            If lstListNotes.SelectedIndices.Count = 0 Then
                Exit Sub
            End If
            If RequestProcessesStop() Then
                Exit Sub
            End If
            ' The previous call's edits are saved while lCallID still points at it.
            SaveNoteAsNeeded()
            lCallID = CInt(GetSelectedLVIKey(lstListNotes))
            Dim rsCu As ADOCE.Recordset
            Dim sSQL As String = "SELECT * FROM " & sCallTable & " WHERE " & sCallFldID & "=" & CStr(lCallID)
            rsCu = AdoSelect(sSQL)
            If Not rsCu.EOF Then
                txtSubject.Text = rsCu.Fields(sCallFldSubject).Value
                ' When the record has no file path, this keeps the database null, so the view
                ' handlers treat the call as a text note.
                vNoteFile = rsCu.Fields(sCallFldFile).Value
                If Not IsDBNull(rsCu.Fields(sCallFldNote).Value) Then
                    txtNote.Text = rsCu.Fields(sCallFldNote).Value
                Else
                    txtNote.Text = ""
                End If
            Else
                txtSubject.Text = ""
                ' A missing record blanks the boxes and marks the call as having no file.
                vNoteFile = DBNull.Value
                txtNote.Text = ""
            End If
            rsCu.Close()
            rsCu = Nothing
            txtSubject.SelectionStart = 0
            txtSubject.SelectionLength = Len(txtSubject.Text)
            txtSubject.Focus()
            ' Reset last, because filling the boxes above fired TextChanged.
            bUpdated = False
        Catch excError As Exception
            MsgBox("Error selecting call: " & excError.Message)
        End Try

    End Sub
    Private Sub btnViewDoc_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        btnViewDoc_Click()
    End Sub

    ''' <summary>
    ''' Hides the input panel and saves the edits when the subject box loses focus; the GotFocus
    ''' handlers show the panel again.
    ''' </summary>
    Private Sub txtSubject_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.LostFocus
        Try
            DisableSIP(sipObj)
            SaveNoteAsNeeded()
        Catch excError As Exception
            MsgBox("Error saving call: " & excError.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same as the subject box: hide the input panel and save the edits.
    ''' </summary>
    Private Sub txtNote_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.LostFocus
        Try
            DisableSIP(sipObj)
            SaveNoteAsNeeded()
        Catch excError As Exception
            MsgBox("Error saving call: " & excError.Message)
        End Try

    End Sub

    Private Sub mnuListNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        btnNewCall_Click()
    End Sub

    Private Sub mnuListRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListRemove.Click
        btnDeleteCall_Click()
    End Sub

    ''' <summary>
    ''' Activating a row goes through btnViewNote_Click, which focuses the note text or opens the
    ''' file note.
    ''' </summary>
    Private Sub lstListNotes_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListNotes.ItemActivate
        btnViewNote_Click()
    End Sub
    Private Sub mnuListViewDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListViewDoc.Click
        btnViewDoc_Click()
    End Sub
    Private Sub lstListNotes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstListNotes.ColumnClick
        SortListOnColumn(lstListNotes, e.Column)
    End Sub
    Private Sub txtSubject_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.GotFocus
        EnableSIP(sipObj)
    End Sub
    Private Sub txtNote_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.GotFocus
        EnableSIP(sipObj)
    End Sub
    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' Passes the form's caption to ShowHelp.
        ShowHelp(Me.Text, "")
    End Sub
End Class
