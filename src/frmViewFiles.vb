Option Explicit On

Imports System.IO

Public Class frmViewFiles

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ResizeFormToFitScreen(Me)
    End Sub

    Private sCurPath As String
    Private bMyAction As Boolean

    Private Sub frmViewFiles_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Initialise form

        Try
            sCurPath = sCurDirectory

            With lstFiles
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons

                .FullRowSelect = True
                .Activation = ItemActivation.OneClick

                ' The same columns as the file chooser, so SortListOnColumn sorts them the same way.
                .Columns.Add(New ColHeader("File name", CInt(.Width * 5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Size", CInt(.Width * 2.5 / 10), HorizontalAlignment.Right, False, ColHeader.eDataType.iInteger))
                .Columns.Add(New ColHeader("Date", CInt(.Width * 2.4 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
            End With

            Me.BackColor = clrEditable4
            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error loading files screen: " & ex.Message)
        End Try

    End Sub

    Private Sub frmViewFiles_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Save the folder so the next file screen opens where this one left off.
        sCurDirectory = sCurPath
    End Sub

    Private Sub PopulateFileList()

        'Fill the path combo and the list of folders and files of sCurPath

        Dim sFolderName As String
        Dim sDirName As String
        Dim sCrumbs() As String
        Dim I As Integer
        Dim di As DirectoryInfo
        Dim dirNext As DirectoryInfo
        Dim fiNext As FileInfo

        ' This stops cmbPath_SelectedIndexChanged from starting a new listing while the combo is
        ' rebuilt and reselected.
        bMyAction = True
        cmbPath.Items.Clear()

        'Add in all sub-paths in the combo
        sCrumbs = Split(sCurPath, "\")
        sFolderName = "\"
        For I = 0 To UBound(sCrumbs)
            If I = 0 Or (sCrumbs(I) <> "") Then
                If Mid(sFolderName, Len(sFolderName), 1) <> "\" Then sFolderName = sFolderName & "\"
                sFolderName = sFolderName & sCrumbs(I)
                cmbPath.Items.Add(sFolderName)
                If sFolderName = sCurPath Then cmbPath.SelectedIndex = cmbPath.Items.Count - 1
            End If
        Next

        lstFiles.Items.Clear()

        sDirName = sCurPath
        If Mid(sCurPath, Len(sCurPath)) <> "\" Then sDirName = sDirName & "\"

        lstFiles.BeginUpdate()
        Try
            di = New DirectoryInfo(sDirName)

            ' Folders carry icon ciIconFileDir; lstFiles_ItemActivate tells folders from files by it.
            For Each dirNext In di.GetDirectories
                lstFiles.Items.Add(NewListViewItem("", dirNext.Name, ciIconFileDir, New String() {"", "", GetGeneralDate(dirNext.LastWriteTime, True)}))
            Next
            For Each fiNext In di.GetFiles
                lstFiles.Items.Add(NewListViewItem("", fiNext.Name, ciIconFileFile, New String() {"", CStr(fiNext.Length), GetGeneralDate(fiNext.LastWriteTime, True)}))
            Next

        Catch ex As Exception
            MsgBox("Error populating file list: " & ex.Message)
        Finally
            lstFiles.EndUpdate()
            bMyAction = False
        End Try

    End Sub

    Private Sub cmbPath_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPath.SelectedIndexChanged

        'Select new item in path drop down

        Try
            If bMyAction Then Exit Sub
            If cmbPath.SelectedIndex < 0 Then Exit Sub

            sCurPath = CStr(cmbPath.Items(cmbPath.SelectedIndex))
            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error changing directory: " & ex.Message)
        End Try

    End Sub

    Private Sub btnUpOneLevel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpOneLevel.Click

        'Move up one directory: the combo lists the path from the root down, so the entry before
        'the selected one is its parent

        Try
            If cmbPath.SelectedIndex <= 0 Then Exit Sub

            sCurPath = CStr(cmbPath.Items(cmbPath.SelectedIndex - 1))
            PopulateFileList()

        Catch ex As Exception
            MsgBox("Error changing directory: " & ex.Message)
        End Try

    End Sub

    Private Sub lstFiles_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFiles.ItemActivate

        'Item activated - go into a folder or open a file

        Dim selectedLI As ListViewItem
        Dim sFile As String

        Try
            selectedLI = GetSelectedLVI(lstFiles)
            If selectedLI Is Nothing Then Exit Sub

            sFile = sCurPath
            If Mid(sFile, Len(sFile), 1) <> "\" Then sFile = sFile & "\"
            sFile = sFile & selectedLI.Text

            If selectedLI.ImageIndex = ciIconFileDir Then
                sCurPath = sFile
                PopulateFileList()
            Else
                ShellExec(sFile, "")
            End If

        Catch ex As Exception
            MsgBox("Error opening file: " & ex.Message)
        End Try

    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        PopulateFileList()
    End Sub

    Private Sub lstFiles_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstFiles.ColumnClick
        Call SortListOnColumn(lstFiles, e.Column)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Call ShowHelp(Me.Text, "")
    End Sub

End Class
