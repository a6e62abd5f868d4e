''' <summary>
''' Lets the user pick one Pocket Outlook task from a list and hands back its ID and text. Load
''' builds four columns, the last a zero-width ID column. RefreshForm then clears the filter and
''' fills the list through PopulateList, which yields to the UI after each task. The shared
''' bProgress flag marks a fill in progress. While it is set, Stop, Refresh, item activation,
''' another PopulateList call and closing all just clear it, so the first such action only halts the
''' fill. On close, the selected row's text and ID go to sChosenText and iChosenID, or "" and 0 when
''' nothing is selected.
''' </summary>
Public Class frmChooseTasks

    '---Class Variables ----------------------------------------------
    Private bBusy As Boolean
    ''' <summary>
    ''' bBusy is set by RefreshForm and cleared on close. bProgress is True while PopulateList is
    ''' filling; clearing it asks the loop to stop.
    ''' </summary>
    Private bProgress As Boolean

    Public Sub New()
        Call InitializeComponent()
        Call ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' Returns bBusy boxed as Object, so it is True from the first RefreshForm until the form
    ''' closes.
    ''' </summary>
    Public Overloads Function IsBusy() As Object
        Return bBusy
    End Function

    ''' <summary>
    ''' Refills the list with tasks that pass sFilter, giving start and due dates only where
    ''' IsDateOk accepts them and a blank otherwise.
    ''' </summary>
    Private Sub PopulateList(ByRef sFilter As String)

        '---Iterates through the Tasks collection and adds each
        '     task to the list box ---
        Dim oCur As InTheHand.PocketOutlook.Task
        Dim sName As String
        Dim lviCur As ListViewItem
        Dim iIcon As Integer
        Dim asSubs(2) As String


        ' A call made while a fill is running acts as a stop request and returns without
        ' refilling.
        If bProgress = True Then
            bProgress = False
            Exit Sub
        End If

        bProgress = True
        ' Stop is live and Refresh is off during the fill; they are swapped back at the end only
        ' when bBusy is set.
        mnuStop.Enabled = True
        mnuRefresh.Enabled = False
        lstContacts.Items.Clear()

        Try
            '---Loop through PIM tasks---
            For Each oCur In pOLA.Tasks.Items()

                If bProgress = False Then Exit For

                sName = GetTaskName(oCur)
                iIcon = GetTaskIcon(oCur)

                ' An empty filter lets every task through, but because Or does not short-circuit,
                ' IsTaskShown still runs for each task.
                If sFilter = "" Or IsTaskShown(oCur, sFilter) Then
                    If IsDateOk(oCur.StartDate) = True Then
                        asSubs(1) = GetGeneralDate(oCur.StartDate, False)
                    Else
                        asSubs(1) = ""
                    End If

                    If IsDateOk(oCur.DueDate) = True Then
                        asSubs(2) = GetGeneralDate(oCur.DueDate, False)
                    Else
                        asSubs(2) = ""
                    End If

                    ' The Oid is passed as text; Closing parses the last column with CInt to
                    ' recover the chosen ID.
                    lviCur = NewListViewItem(CStr(oCur.Oid), sName, iIcon, asSubs)
                    lstContacts.Items.Add(lviCur)
                End If
                ' Lets Stop, Refresh, Filter, item clicks and Close run during the loop, also
                ' while tasks that the filter hides are passed; they clear bProgress and the check
                ' at the top of the loop ends it.
                System.Windows.Forms.Application.DoEvents()
            Next oCur
        Catch ex As System.Exception
            MsgBox("Error populating tasks list: " & ex.Message)
        End Try
        '---Clean up
        lviCur = Nothing
        asSubs = Nothing

        ' Reached after a normal finish, a stop request or a caught error, so the flag is cleared
        ' in every case.
        bProgress = False
        If bBusy = True Then
            mnuStop.Enabled = False
            mnuRefresh.Enabled = True
        End If
    End Sub

    ' Setup form
    Private Sub RefreshForm()
        ' Clears the filter so the first fill lists every task. bBusy is set before filling so
        ' that PopulateList restores the menus afterwards.
        Call RequestProcessesStop()
        bBusy = True
        txtFilter.Text = ""
        Call PopulateList(txtFilter.Text)
    End Sub

    '---Internal Procedures --------------------------------------
    Private Sub frmChooseTasks_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        '---The form is closing---
        Dim lviCur As ListViewItem

        Try
            ' A close during a fill is cancelled and only stops the fill; the user must close
            ' again.
            If bProgress = True Then
                e.Cancel = True
                bProgress = False
                Exit Sub
            End If

            Call lstContacts.Focus()

            '---Get the information---
            bProgress = False
            bBusy = False
            lviCur = GetSelectedLVI(lstContacts)
            If lviCur IsNot Nothing Then
                ' The ID sits in the last, zero-width column. If CInt fails, the catch leaves
                ' iChosenID and sChosenText as they were.
                iChosenID = CInt(lviCur.SubItems(lstContacts.Columns.Count - 1).Text)
                sChosenText = lviCur.Text
            Else
                iChosenID = 0
                sChosenText = ""
            End If
        Catch ex As System.Exception
            MsgBox("Error closing task chooser: " & ex.Message)
        End Try
    End Sub

    ' Sets up the layout and fills in data
    Private Sub frmChooseTasks_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            '---Set column widths and select extended view---
            Me.lstContacts.LargeImageList = lhIcons
            Me.lstContacts.SmallImageList = lhIcons
            With Me.lstContacts
                .Activation = ItemActivation.OneClick
                .FullRowSelect = True
                ' Widths are fractions of the list width; at 240 pixels they come to 137, 96 and
                ' 41, while the ID column at 0 stays hidden.
                .Columns.Add(New ColHeader("Task", _
                    CInt(.Width * 5.7 / 10), HorizontalAlignment.Left, True, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Starts", _
                    CInt(.Width * 4 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("Due", _
                    CInt(.Width * 1.7 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            BackColor = clrEditable4

            Call RefreshForm()

        Catch ex As System.Exception
            ' Errors are reported only once RefreshForm has set bBusy, so a failure while building
            ' columns passes silently.
            If bBusy = True Then
                MsgBox("Error loading task chooser: " & ex.Message)
            End If
        End Try
    End Sub

    Private Sub btnShowAll_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Try
            '---Populate the list of tasks---
            If bProgress = True Then Exit Sub

            ' Disabled during the fill so DoEvents cannot let a second click start another one.
            btnFilter.Enabled = False
            Call PopulateList(txtFilter.Text)
            btnFilter.Enabled = True
        Catch ex As System.Exception
            MsgBox("Error filtering tasks: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        bProgress = False
    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        Try
            ' While a fill runs, Refresh acts as a second Stop button.
            If bProgress = True Then
                bProgress = False
                Exit Sub
            End If
            Call PopulateList(txtFilter.Text)
        Catch ex As System.Exception
            MsgBox("Error refreshing list: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContacts.ItemActivate
        Try
            ' With OneClick activation a single tap closes the form, and Closing picks up the
            ' selection; a tap during a fill only stops the fill.
            If bProgress = True Then
                bProgress = False
                Exit Sub
            End If
            Call Close()
        Catch ex As System.Exception
            MsgBox("Error selecting task: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstContacts.ColumnClick
        Call SortListOnColumn(lstContacts, e.Column)
    End Sub

    Private Sub txtFilter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.GotFocus
        ' Enabled on focus and disabled again on LostFocus, so it stays on only while the filter
        ' box has focus.
        Call EnableSIP(sipObj)
    End Sub

    Private Sub txtFilter_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.LostFocus
        Call DisableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        Call ShowHelp(Me.Text, "")
    End Sub
End Class
