' Lets the user browse folders, starting at sCurDirectory, and pick one file. The result goes back
' through iChosenID, sChosenText and an updated sCurDirectory when the form closes.
' PopulateFileList fills the path drop-down with sCurPath and each of its ancestors, then fills
' the list with subfolders and then files. It pumps messages after each row, so Stop, a list tap,
' Refresh or closing can clear bProgress and end the listing early. Activating a folder row opens
' that folder; activating a file row records its full path and closes the form.
Option Explicit On

Imports System.IO

Public Class frmChooseFile

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' Folder being listed; the drop-down, Up and folder activation change it before calling
    ''' PopulateFileList, and Closing stores it back in sCurDirectory.
    ''' </summary>
    Private sCurPath As String
    ''' <summary>
    ''' Full path of the activated file; empty until a file row is activated, and Closing treats
    ''' empty as a cancel.
    ''' </summary>
    Private sChosenFile As String

    ''' <summary>
    ''' True from RefreshForm until a real close; the menu items are re-enabled only while it is
    ''' set.
    ''' </summary>
    Private bBusy As Boolean
    ''' <summary>
    ''' True while PopulateFileList is filling the list; clearing it from an event handler is how a
    ''' listing is stopped.
    ''' </summary>
    Private bProgress As Boolean
    ''' <summary>
    ''' Set while PopulateFileList rebuilds the drop-down and list, so SelectedIndexChanged and
    ''' ItemActivate ignore the changes it makes.
    ''' </summary>
    Private bMyAction As Boolean

    Private Sub btnUpOneLevel_Click()

        'Move up one directory

        Try

            ' The drop-down lists paths root first, so the entry before the selected one is the
            ' parent; at index 0 (the root) or with nothing selected there is no parent to go to.
            If cmbPath.SelectedIndex <= 0 Then Exit Sub

            sCurPath = CStr(cmbPath.Items(cmbPath.SelectedIndex - 1))
            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error changing directory: " & ex.Message)
        End Try

    End Sub

    Private Sub RefreshForm()

        'Start again!

        Call RequestProcessesStop()

        ' Clearing the pick first means Closing reports a cancel unless a file row is activated
        ' later.
        sChosenFile = ""
        bBusy = True
        PopulateFileList()

    End Sub

    Private Sub frmChooseFile_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        'Form closing

        Dim curItem As ListViewItem
        Try
            ' Closing while a listing runs only stops the listing and keeps the form open; a
            ' second close then proceeds.
            If bProgress Then
                e.Cancel = True
                bProgress = False
                Exit Sub
            End If

            ' Keeps the last folder shown so the next chooser opens there.
            sCurDirectory = sCurPath
            bProgress = False
            bBusy = False

            curItem = GetSelectedLVI(lstFiles)

            ' A file is picked only when it was activated, which sets sChosenFile; a row that is
            ' only selected, e.g. by a tap that stopped a listing, is no pick.
            If (curItem IsNot Nothing) And sChosenFile <> "" Then
                'Picked something
                iChosenID = 1
                sChosenText = sChosenFile
            Else
                'Cancelled
                iChosenID = 0
                sChosenText = ""
            End If

        Catch ex As Exception
            MsgBox("Error closing file chooser: " & ex.Message)
        End Try

    End Sub

    Private Sub frmChooseFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Initialise form

        Try
            sCurPath = sCurDirectory

            With lstFiles
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons

                .FullRowSelect = True
                .Activation = ItemActivation.OneClick

                .Columns.Add(New ColHeader("File name", CInt(.Width * 5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Size", CInt(.Width * 2.5 / 10), HorizontalAlignment.Right, False, ColHeader.eDataType.iInteger))
                .Columns.Add(New ColHeader("Date", CInt(.Width * 2.4 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))

            End With

            Me.BackColor = clrEditable4
            RefreshForm()

        Catch ex As Exception
            ' bBusy is still False if the error comes before RefreshForm, so such an error is not
            ' shown.
            If bBusy Then
                MsgBox("Error loading file chooser: " & ex.Message)
            End If
        End Try

    End Sub

    Private Sub PopulateFileList()

        'Put together a list

        Dim sFolderName As String
        Dim sDirName As String
        Dim sSize As String
        Dim lSize As Long
        Dim dtFileDate As Date
        Dim iIcon As Integer

        Dim curLI As ListViewItem
        Dim curSubItem As ListViewItem.ListViewSubItem
        Dim sCrumbs() As String
        Dim I As Integer
        Dim iIndex As Integer

        Dim di As DirectoryInfo
        Dim dirNext As DirectoryInfo
        Dim fiNext As FileInfo
        Dim subdirs() As DirectoryInfo
        Dim subFiles() As FileInfo

        ' A call made while a listing is in progress acts as a stop request instead of starting a
        ' second listing.
        If bProgress Then bProgress = False : Exit Sub

        bMyAction = True

        cmbPath.Items.Clear()

        'Add in all sub-paths in the combo
        sCrumbs = Split(sCurPath, "\")
        sFolderName = "\"
        ' For sCurPath "\A\B" the split gives "", "A", "B" and the entries become "\", "\A" and
        ' "\A\B", with the last one selected. Empty pieces after the first are skipped, so a
        ' non-root path with a trailing separator matches no entry and leaves nothing selected.
        For I = 0 To UBound(sCrumbs)
            If I = 0 Or (sCrumbs(I) <> "") Then
                If Mid(sFolderName, Len(sFolderName), 1) <> "\" Then sFolderName = sFolderName & "\"
                sFolderName = sFolderName & sCrumbs(I)
                iIndex = cmbPath.Items.Add(sFolderName)
                ' Setting SelectedIndex raises SelectedIndexChanged, which is ignored because
                ' bMyAction is set.
                If sFolderName = sCurPath Then cmbPath.SelectedIndex = iIndex
            End If
        Next
        sCrumbs = Nothing

        lstFiles.Items.Clear()

        sDirName = sCurPath
        ' Gives DirectoryInfo a trailing separator; the root "\" already has one and is used as
        ' is.
        If Mid(sCurPath, Len(sCurPath)) <> "\" Then sDirName = sDirName & "\"

        bProgress = True

        ' During the listing only Stop is available; Refresh is turned back on when the listing
        ' ends.
        Me.mnuStop.Enabled = True
        Me.mnuRefresh.Enabled = False

        Try
            di = New DirectoryInfo(sDirName)

            ' The icon index is what marks a row as a folder; ItemActivate relies on it to decide
            ' between opening and choosing.
            iIcon = ciIconFileDir
            subdirs = di.GetDirectories

            For Each dirNext In subdirs
                ' bProgress is cleared by a handler run during DoEvents below; the loop ends and
                ' the rows added so far stay.
                If Not (bProgress) Then
                    bMyAction = False
                    If bBusy Then
                        Me.mnuStop.Enabled = False
                        Me.mnuRefresh.Enabled = True
                    End If
                    Exit For
                End If

                curLI = New ListViewItem(dirNext.Name)
                curLI.ImageIndex = iIcon
                curLI.Selected = False

                curSubItem = New ListViewItem.ListViewSubItem
                ' Folders get an empty size so every row has the same three columns.
                curSubItem.Text = ""
                curLI.SubItems.Add(curSubItem)

                dtFileDate = dirNext.LastWriteTime
                curSubItem = New ListViewItem.ListViewSubItem
                curSubItem.Text = GetGeneralDate(dtFileDate, True)
                curLI.SubItems.Add(curSubItem)

                lstFiles.Items.Add(curLI)

                ' Lets queued clicks and taps run between rows, which is how a stop request can
                ' arrive mid-listing.
                Application.DoEvents()
            Next

            iIcon = ciIconFileFile
            subFiles = di.GetFiles

            For Each fiNext In subFiles
                ' A stop during the folder loop still falls through to GetFiles and ends here on
                ' the first file.
                If Not (bProgress) Then
                    bMyAction = False
                    If bBusy Then
                        Me.mnuStop.Enabled = False
                        Me.mnuRefresh.Enabled = True
                    End If
                    Exit For
                End If

                lSize = fiNext.Length
                ' Size is shown in bytes as a plain number.
                sSize = CStr(lSize)

                curLI = New ListViewItem(fiNext.Name)
                curLI.ImageIndex = iIcon
                curLI.Selected = False

                curSubItem = New ListViewItem.ListViewSubItem
                curSubItem.Text = sSize
                curLI.SubItems.Add(curSubItem)

                dtFileDate = fiNext.LastWriteTime
                curSubItem = New ListViewItem.ListViewSubItem
                curSubItem.Text = GetGeneralDate(dtFileDate, True)
                curLI.SubItems.Add(curSubItem)

                lstFiles.Items.Add(curLI)

                Application.DoEvents()
            Next

        Catch ex As Exception
            MsgBox("Error populating file list: " & ex.Message)
        Finally
            dirNext = Nothing
            fiNext = Nothing
            di = Nothing
        End Try

        ' Also reached after an exception, so the menus are restored either way, but only while
        ' bBusy is set.
        If bBusy Then
            Me.mnuStop.Enabled = False
            Me.mnuRefresh.Enabled = True
        End If

        bProgress = False
        bMyAction = False

        curLI = Nothing
        curSubItem = Nothing

    End Sub

    ''' <summary>
    ''' Returns bBusy, True once RefreshForm has run and False after a real close; declared without
    ''' a type, so it returns Object.
    ''' </summary>
    Public Function IsBusy()

        'Function to return busy status of this form

        IsBusy = bBusy

    End Function

    Private Sub cmbPath_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPath.SelectedIndexChanged

        'Select new item in path drop down

        Try

            ' Skips the selection PopulateFileList makes itself while rebuilding the drop-down.
            If bMyAction Then Exit Sub
            If cmbPath.SelectedIndex < 0 Then Exit Sub

            sCurPath = CStr(cmbPath.Items(cmbPath.SelectedIndex))
            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error changing directory: " & ex.Message)
        End Try

    End Sub

    Private Sub btnUpOneLevel_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpOneLevel.Click
        Call btnUpOneLevel_Click()
    End Sub

    Private Sub lstFiles_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.ItemActivate

        'Item activated - either select or choose file

        Dim selectedLI As ListViewItem

        Try

            ' A tap during a listing stops it rather than opening the row.
            If bProgress Then bProgress = False : Exit Sub
            If bMyAction Then Exit Sub

            If lstFiles.SelectedIndices.Count = 0 Then Exit Sub

            selectedLI = GetSelectedLVI(lstFiles)

            ' Rows are told apart by their icon, not by querying the file system again.
            If selectedLI.ImageIndex = ciIconFileDir Then
                'Navigate into selection
                If Mid(sCurPath, Len(sCurPath), 1) <> "\" Then sCurPath = sCurPath & "\"
                sCurPath = sCurPath & selectedLI.Text
                PopulateFileList()
            Else
                'Choosing file and close
                sChosenFile = sCurPath
                'Add in directory separator
                If Mid(sChosenFile, Len(sChosenFile), 1) <> "\" Then sChosenFile = sChosenFile & "\"
                sChosenFile = sChosenFile & selectedLI.Text
                ' Close runs frmChooseFile_Closing, which reports sChosenFile as the pick.
                Me.Close()
            End If

        Catch ex As Exception
            MsgBox("Error selecting file: " & ex.Message)
        End Try

    End Sub

    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click

        bProgress = False

    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click

        Try

            ' As in PopulateFileList, a click during a listing stops it instead of restarting it.
            If bProgress Then bProgress = False : Exit Sub

            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error refreshing list: " & ex.Message)
        End Try

    End Sub

    Private Sub lstFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstFiles.ColumnClick
        Call SortListOnColumn(lstFiles, e.Column)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Call ShowHelp(Me.Text, "")
    End Sub

End Class
