' Shows the notes belonging to one parent record, and lets the user edit, create and delete them
' or turn a note into an attached file. The caller sets the public query, table and field-name
' fields before the form loads. Load then builds the list columns and calls QueryRS, which fills
' the list and selects the note in lNoteID. Selecting an item loads that row into the two edit
' boxes and records its ID and file value. Any text change sets bUpdated, and SaveNoteAsNeeded
' runs before each action that switches, creates, deletes or closes, so pending edits are written
' to the note they belong to.
Option Strict On
Option Explicit On

Imports Microsoft.WindowsCE.Forms
Imports InTheHand.Data.Adoce

Public Class frmViewNotes
    Inherits System.Windows.Forms.Form

#Region " My code "

    ''' <summary>
    ''' These strings are joined directly into SQL text, so the field strings must be column names
    ''' of sNoteTable. All of them must be set before Load, because Load calls QueryRS.
    ''' </summary>
    Public sNoteSQL As String
    Public sNoteTable As String
    Public sNoteFldID As String
    Public sNoteFldSubject As String
    Public sNoteFldDate As String
    Public sNoteFldNote As String
    Public sNoteFldFile As String
    Public sNoteFldParent As String
    ''' <summary>
    ''' Written into the parent column of every note created here.
    ''' </summary>
    Public lNoteValParent As Integer

    ''' <summary>
    ''' Set by any change to the subject or note text and cleared after a save or a reload; while
    ''' false, SaveNoteAsNeeded writes nothing.
    ''' </summary>
    Private bUpdated As Boolean
    ''' <summary>
    ''' True once QueryRS has run; RefreshForm reloads the list only while it is set, and closing or
    ''' ResetInited clears it.
    ''' </summary>
    Private bInited As Boolean
    '-----TEXT FILES-----
    Private lNoteID As Integer
    ''' <summary>
    ''' The file column of the selected note: DBNull or Nothing means a plain text note, otherwise
    ''' it is a path that is opened with ShowFileNote and deleted along with the note.
    ''' </summary>
    Private vNoteFile As Object
    '-------------------

    Friend WithEvents imgButViewFile As ImageButton

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        ' The view-file button is built here rather than in the designer; its Click goes through
        ' the two-argument adapter to the argument-less btnViewDoc_Click.
        Me.imgButViewFile = New ImageButton
        With Me.imgButViewFile
            ' The resource name must match the embedded file's manifest name, including the root
            ' namespace prefix.
            .Image = New Bitmap(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("SolviRa.notefile.gif"))
            .Location = New Point(211, 116)
            .Size = New Size(22, 22)
            AddHandler .Click, AddressOf Me.btnViewDoc_Click
        End With
        Me.Controls.Add(Me.imgButViewFile)
        modLayout.ResizeFormToFitScreen(Me)
    End Sub

    '-----TEXT FILES-----
    Public Sub QueryRS()
        ' Reloads the list and reselects the item whose key equals lNoteID; the flags are reset
        ' afterwards so text loaded during selection does not count as an edit.
        PopulateNotesList(Me.lstListNotes, Me.sNoteSQL, Me.sNoteFldID, Me.sNoteFldSubject, Me.sNoteFldDate, Me.sNoteFldFile)
        SetListViewSelection(Me.lstListNotes, CStr(Me.lNoteID))
        Me.bUpdated = False
        Me.bInited = True

        'if empty, create a new one
        If Me.lstListNotes.Items.Count = 0 Then
            ' An empty list gets a fresh note, so the edit boxes always have a row behind them.
            Call btnNewTextNote_Click()
        End If
    End Sub

    Private Sub btnDeleteNote_Click()
        Try
            ' A true result means another process refused to stop, so nothing is changed.
            If RequestProcessesStop() Then Exit Sub 'operation interrupted

            Dim sSQL As String

            If Me.lstListNotes.SelectedIndices.Count = 0 Then
                Exit Sub
            End If

            'Stop current edition
            SaveNoteAsNeeded()

            ' The subject in the prompt is the one just saved above.
            Dim sMsg As String = "Are you sure you want to delete note '" & Me.txtSubject.Text & "'?"
            If ShowConfirm(sMsg) Then
                ' Clearing the boxes raises TextChanged, which sets bUpdated; it is reset
                ' afterwards so the cleared text is never saved over another note.
                Me.txtSubject.Text = ""
                Me.txtNote.Text = ""
                Me.bUpdated = False
                sSQL = "DELETE FROM " & Me.sNoteTable & " WHERE " & Me.sNoteFldID & "=" & CStr(Me.lNoteID)
                AdoUpdate(sSQL)
                ' The attached file is removed only when the column holds a non-empty path that
                ' still exists.
                If Not IsDBNull(Me.vNoteFile) AndAlso Len(Me.vNoteFile) > 0 Then
                    If IO.File.Exists(CStr(Me.vNoteFile)) Then IO.File.Delete(CStr(Me.vNoteFile))
                End If

                ' The item is removed locally rather than by a reload. Selecting item 0 raises
                ' SelectedIndexChanged, which loads that note and moves lNoteID; an empty list
                ' sets lNoteID to 0 instead.
                Me.lstListNotes.Items.RemoveAt(Me.lstListNotes.SelectedIndices(0))
                If Me.lstListNotes.Items.Count <> 0 Then
                    Me.lstListNotes.Items(0).Selected = True
                Else
                    Me.lNoteID = 0
                End If
            End If

        Catch ex As Exception
            MsgBox("Error deleting note: " & ex.Message)
        End Try
    End Sub

    Private Sub btnNewTextNote_Click()
        Try
            If RequestProcessesStop() Then Exit Sub 'operation interrupted

            Dim objRs As Recordset

            'Save current note as needed
            SaveNoteAsNeeded()

            'Starts new edition
            objRs = AdoSelectDyn(Me.sNoteSQL)
            ' A new row gets the next ID from AdoGetID, the parent value, a placeholder subject,
            ' the current date and empty text; the file column is left unset, so it starts as a
            ' text note.
            objRs.AddNew()
            Me.lNoteID = AdoGetID(Me.sNoteTable)
            objRs.Fields(Me.sNoteFldID).Value = Me.lNoteID
            objRs.Fields(Me.sNoteFldParent).Value = Me.lNoteValParent
            objRs.Fields(Me.sNoteFldSubject).Value = "NoSubject"
            objRs.Fields(Me.sNoteFldDate).Value = Now
            objRs.Fields(Me.sNoteFldNote).Value = ""
            objRs.Update()
            objRs.Close()
            objRs = Nothing

            ' The reload shows the new row, and selecting it by its new ID loads it through
            ' SelectedIndexChanged. The whole subject is then highlighted so typing replaces the
            ' placeholder.
            PopulateNotesList(Me.lstListNotes, Me.sNoteSQL, Me.sNoteFldID, Me.sNoteFldSubject, Me.sNoteFldDate, Me.sNoteFldFile)
            SetListViewSelection(Me.lstListNotes, CStr(Me.lNoteID))
            Me.txtSubject.Focus()
            Me.txtSubject.SelectionStart = 0
            Me.txtSubject.SelectionLength = Len(Me.txtSubject.Text)

        Catch ex As Exception
            MsgBox("Error creating note: " & ex.Message)
        End Try
    End Sub

    Private Sub btnViewNote_Click()
        Try
            ' Text notes just move focus to the editor; notes with a file open it instead.
            If IsDBNull(Me.vNoteFile) Or Me.vNoteFile Is Nothing Then
                'text
                Me.txtNote.Focus()
            Else
                'file
                Me.btnViewDoc_Click()
            End If

        Catch ex As Exception
            MsgBox("Error showing note: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adapter with the event signature, needed because AddHandler cannot target the argument-less
    ''' overload.
    ''' </summary>
    Private Sub btnViewDoc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call btnViewDoc_Click()
    End Sub
    Private Sub btnViewDoc_Click()
        Try
            If RequestProcessesStop() Then Exit Sub 'operation interrupted
            Dim objRs As Recordset

            If Me.lstListNotes.SelectedIndices.Count = 0 Then
                Exit Sub
            End If

            'first save new/modified/deleted notes
            SaveNoteAsNeeded()

            ' On first use a text note becomes a file note. It gets a new file name and the
            ' current date, and keeps its text, or a placeholder if the text is empty.
            If IsDBNull(Me.vNoteFile) Or Me.vNoteFile Is Nothing Then
                'new note file
                If Me.txtNote.Text = "" Then
                    Me.txtNote.Text = "<text note>"
                End If
                objRs = AdoSelectDyn("SELECT * FROM " & Me.sNoteTable & " WHERE " & Me.sNoteFldID & "=" & CStr(Me.lNoteID))
                If Not objRs.EOF Then
                    objRs.Fields(Me.sNoteFldDate).Value = Now
                    Me.vNoteFile = GetNewFileNoteName()
                    objRs.Fields(Me.sNoteFldFile).Value = Me.vNoteFile
                    objRs.Fields(Me.sNoteFldNote).Value = Me.txtNote.Text
                    objRs.Update()
                End If
                objRs.Close()
                objRs = Nothing
                ' The placeholder assignment raised TextChanged, but the text was already written
                ' above, so the flag is cleared.
                Me.bUpdated = False

                Dim oLvi As ListViewItem = GetListViewItem(Me.lstListNotes, CStr(Me.lNoteID))
                If Not oLvi Is Nothing Then
                    ' Only the matching list item's icon changes, so no reload is needed.
                    oLvi.ImageIndex = ciIconNoteFile
                    oLvi = Nothing
                End If
            End If

            Call ShowFileNote(CStr(Me.vNoteFile))
            Me.BringToFront()

        Catch ex As Exception
            MsgBox("Error showing note: " & ex.Message)
        End Try
    End Sub

    '------------------

    Private Sub RefreshForm()
        ' Clears the editors; the list is reloaded only after QueryRS has marked the form
        ' initialised.
        Me.txtSubject.Text = ""
        Me.txtNote.Text = ""
        Me.bUpdated = False
        If Me.bInited Then
            PopulateNotesList(Me.lstListNotes, Me.sNoteSQL, Me.sNoteFldID, Me.sNoteFldSubject, Me.sNoteFldDate, Me.sNoteFldFile)
            SetListViewSelection(Me.lstListNotes, CStr(Me.lNoteID))
        End If
    End Sub

    Private Sub frmViewNotes_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Closing is cancelled when the stop request is refused.
            If RequestProcessesStop() Then e.Cancel = True : Exit Sub 'operation interrupted
            ' Focus moves to the list first, so an edit box loses focus and its LostFocus handler
            ' hides the input panel.
            Me.lstListNotes.Focus()

            'Stop current edition
            Call SaveNoteAsNeeded()
            Me.bInited = False

        Catch ex As Exception
            MsgBox("Error closing notes screen: " & ex.Message)
        End Try
    End Sub

    Private Sub frmViewNotes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            With Me.lstListNotes
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True

                ' Column widths are fractions of the list width; for a width of 240, Subject gets
                ' 139 and Date gets 98. The zero-width ID column holds the item key.
                .Columns.Add(New ColHeader("Subject", CInt((.Width * 5.8) / 10), HorizontalAlignment.Left, True, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Date", CInt((.Width * 4.1) / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            Me.BackColor = modGlobals.clrEditable3

            Me.bUpdated = False
            ' Cleared before QueryRS, which sets it again once the list is filled.
            Me.bInited = False
            QueryRS()

        Catch ex As Exception
            MsgBox("Error loading notes screen: " & ex.Message)
        End Try
    End Sub

    Private Sub txtNote_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.TextChanged
        Me.bUpdated = True
    End Sub

    Private Sub txtSubject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.TextChanged
        Me.bUpdated = True
    End Sub

    Private Sub SaveNoteAsNeeded()
        ' The flag is cleared before writing, so a failed write is not retried on the next call,
        ' and the exception goes to the caller's Catch.
        If Not Me.bUpdated Then Exit Sub
        Me.bUpdated = False

        ' The row is found by lNoteID, which still names the previously loaded note; this is why
        ' callers save before changing lNoteID.
        If Me.lstListNotes.SelectedIndices.Count = 0 Then Exit Sub

        Dim objRs As Recordset = AdoSelectDyn("SELECT * FROM " & Me.sNoteTable & " WHERE " & Me.sNoteFldID & "=" & CStr(Me.lNoteID))
        If Not objRs.EOF Then
            objRs.Fields(Me.sNoteFldSubject).Value = Me.txtSubject.Text
            objRs.Fields(Me.sNoteFldDate).Value = Now
            objRs.Fields(Me.sNoteFldNote).Value = Me.txtNote.Text
            objRs.Update()
        End If
        objRs.Close()
        objRs = Nothing
        ' The list text is updated in place to the new subject; the date column is left as it was
        ' until the next reload.
        Dim oLvi As ListViewItem = GetListViewItem(Me.lstListNotes, CStr(Me.lNoteID))
        If Not oLvi Is Nothing Then
            oLvi.Text = Me.txtSubject.Text
        End If
        oLvi = Nothing

    End Sub

    Public Sub ResetInited()
        Me.bInited = False
    End Sub

    Private Sub mnuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNew.Click
        Call btnNewTextNote_Click()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Call btnDeleteNote_Click()
    End Sub

    Private Sub lstListNotes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstListNotes.SelectedIndexChanged
        Try
            If Me.lstListNotes.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() Then Exit Sub 'operation interrupted

            Dim objRs As Recordset
            Dim sSQL As String

            'Stop current edition
            SaveNoteAsNeeded()

            ' The selected item's key must convert to an integer ID.
            Me.lNoteID = CInt(GetSelectedLVIKey(Me.lstListNotes))
            sSQL = "SELECT * FROM " & Me.sNoteTable & " WHERE " & Me.sNoteFldID & "=" & CStr(Me.lNoteID)
            objRs = AdoSelect(sSQL)
            If Not objRs.EOF Then
                Me.txtSubject.Text = CStr(objRs.Fields(Me.sNoteFldSubject).Value)
                ' Kept as the raw column value, which may be DBNull.
                Me.vNoteFile = objRs.Fields(Me.sNoteFldFile).Value
                If Not IsDBNull(objRs.Fields(Me.sNoteFldNote).Value) Then
                    Me.txtNote.Text = CStr(objRs.Fields(Me.sNoteFldNote).Value)
                Else
                    Me.txtNote.Text = ""
                End If
            Else
                Me.txtSubject.Text = ""
                ' A missing row leaves empty boxes and counts as a text note.
                Me.vNoteFile = System.DBNull.Value
                Me.txtNote.Text = ""
            End If
            objRs.Close()
            objRs = Nothing

            Me.txtSubject.SelectionStart = 0
            Me.txtSubject.SelectionLength = Len(Me.txtSubject.Text)
            Me.txtSubject.Focus()
            ' Filling the boxes raised TextChanged; resetting the flag stops unchanged text from
            ' being saved back.
            Me.bUpdated = False

        Catch ex As Exception
            MsgBox("Error selecting note: " & ex.Message)
        End Try
    End Sub

    Private Sub txtSubject_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.LostFocus
        Try
            ' Hides the input panel and saves, so edits are written as soon as focus leaves a box.
            Call DisableSIP(Me.sipObj)
            Call SaveNoteAsNeeded()

        Catch ex As Exception
            MsgBox("Error saving note: " & ex.Message)
        End Try
    End Sub

    Private Sub txtNote_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.LostFocus
        Try
            Call DisableSIP(Me.sipObj)
            Call SaveNoteAsNeeded()

        Catch ex As Exception
            MsgBox("Error saving note: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuListRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListRemove.Click
        Call btnDeleteNote_Click()
    End Sub

    Private Sub mnuListNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListNew.Click
        Call btnNewTextNote_Click()
    End Sub

    Private Sub lstListNotes_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstListNotes.ItemActivate
        btnViewNote_Click()
    End Sub

    Private Sub mnuListViewDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuListViewDoc.Click
        btnViewDoc_Click()
    End Sub

    Private Sub lstListNotes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstListNotes.ColumnClick
        ' The list is sorted by whichever column header was clicked.
        SortListOnColumn(Me.lstListNotes, e.Column)
    End Sub

    Private Sub txtNote_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNote.GotFocus
        ' The input panel appears only while an edit box has focus.
        Call EnableSIP(Me.sipObj)
    End Sub

    Private Sub txtSubject_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubject.GotFocus
        Call EnableSIP(Me.sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' The help topic is chosen by the form's caption.
        ShowHelp(Me.Text, "")
    End Sub

#End Region

End Class
