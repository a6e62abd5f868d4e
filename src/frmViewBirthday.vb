' Lists Pocket Outlook contacts whose birthday falls within a chosen number of days from today,
' and opens a contact's profile when a row is activated. Loading the form stops other processes,
' marks it busy and selects "2" in the day combo, whose change handler then fills the list.
' PopulateContactsList walks the named contacts, keeps those whose birthday this year or next year
' falls inside the window, and yields through DoEvents after each added row. While it runs, Stop,
' Refresh, row activation or closing the form clear bProgress to end the loop.
Imports Microsoft.WindowsCE.Forms
Imports System.ComponentModel
Imports InTheHand.PocketOutlook
Imports SolviRa.modGlobals
Imports SolviRa.modUtils
Imports SolviRa.modProc
Imports SolviRa.modLayout
Imports SolviRa.modPimUtils

Public Class frmViewBirthday

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ResizeFormToFitScreen(Me)
    End Sub

    ''' <summary>
    ''' Set on Load and cleared on Closing; PopulateContactsList re-enables Refresh only while this
    ''' is True.
    ''' </summary>
    Private bBusy As Boolean
    ''' <summary>
    ''' True while the list is being filled; it is also the cancel signal, since clearing it makes
    ''' the loop exit before the next contact.
    ''' </summary>
    Private bProgress As Boolean

    ''' <summary>
    ''' Declared without a return type, so it returns the flag as Object.
    ''' </summary>
    Public Function IsBusy()
        IsBusy = bBusy
    End Function

    Private Sub PopulateContactsList(ByRef sFilter As String)
        Const mSub As String = "PopulateContactsList"

        Dim sCrit As String
        Dim objRestrict As OutlookItemCollection = Nothing
        Dim objData As Contact
        Dim lviX As ListViewItem
        Dim sQ As String
        Dim sCN As String
        Dim dtNext As Date
        Dim dtThen As Date
        Dim dtNow As Date
        Dim lDaysFromB As Integer
        Dim lDaysNext As Integer
        Dim iCritDigit As Integer

        'Disable user input
        If bProgress Then
            bProgress = False
            Exit Sub
        Else
            bProgress = True
        End If
        mnuStop.Enabled = True
        mnuRefresh.Enabled = False

        lstContacts.Items.Clear()

        objData = Nothing
        Dim sSubItems(2) As String
        Try
            sQ = Chr(34)
            ' Builds the restriction [FirstName] <> "" Or [LastName] <> "", so contacts with no
            ' first or last name are never listed.
            sCrit = "[FirstName] <> " & sQ & sQ & " Or [LastName] <> " & sQ & sQ
            objRestrict = pOLA.Contacts.Items.Restrict(sCrit)

            iCritDigit = -1
            ' Only a filter starting with a digit becomes a day window; any other text keeps -1,
            ' meaning every contact with a valid birthday. A value such as "2a" makes CType throw,
            ' and the Catch below reports it.
            If Len(sFilter) > 0 Then
                If Char.IsDigit(sFilter.Chars(0)) Then
                    iCritDigit = CType(sFilter, Integer)
                End If
            End If
            '
            For Each objData In objRestrict
                If Not bProgress Then Exit For

                If IsDateOk(objData.Birthday) Then
                    ' Both this year's and next year's birthday are checked so that year-end wraps
                    ' work. For example, on 20 Dec with a 1 Jan birthday, dtThen is 19 days in the
                    ' past, but dtNext is 12 days ahead, so a 14-day window includes it.
                    ' DateSerial rolls 29 Feb over to 1 Mar in non-leap years.
                    dtThen = DateSerial(Year(Now), Month(objData.Birthday), DateAndTime.Day(objData.Birthday))
                    dtNext = DateSerial(Year(Now) + 1, Month(objData.Birthday), DateAndTime.Day(objData.Birthday))
                    ' DateValue drops the time of day, so the differences count whole days.
                    dtNow = DateValue(Now)
                    lDaysFromB = DateDiff(DateInterval.DayOfYear, dtNow, dtThen)
                    lDaysNext = DateDiff(DateInterval.DayOfYear, dtNow, dtNext)
                    ' The window is inclusive: a birthday today gives 0, and one exactly
                    ' iCritDigit days away is still listed.
                    If (iCritDigit = -1) Or ((lDaysFromB >= 0) And (lDaysFromB <= iCritDigit)) Or ((lDaysNext >= 0) And (lDaysNext <= iCritDigit)) Then
                        'Get the complete fullName
                        sCN = GetContactName(objData)

                        'Create a new listview item
                        sSubItems(1) = objData.LastName
                        sSubItems(2) = Format(objData.Birthday, "Short Date")
                        ' The contact's Oid becomes the item key, which btnViewContact_Click reads
                        ' back with GetSelectedLVIKey and converts to Integer.
                        lviX = NewListViewItem(CType(objData.Oid, String), objData.FirstName, ciIconTypePerson, sSubItems)

                        'Add the new row to the listview
                        lstContacts.Items.Add(lviX)
                        ' Lets Stop, Refresh and other events run between rows; those handlers
                        ' cancel this loop by clearing bProgress.
                        Application.DoEvents()
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("Error populating birthdays list: " & ex.Message)
        Finally
            ' Runs on success, error or cancel alike, so the restricted collection is always
            ' disposed.
            If Not objRestrict Is Nothing Then objRestrict.Dispose()
            objRestrict = Nothing
        End Try

        lviX = Nothing
        sSubItems = Nothing

        'Turn user input back on
        bProgress = False
        ' After Closing has cleared bBusy, the menus are left unchanged.
        If bBusy Then
            mnuStop.Enabled = False
            mnuRefresh.Enabled = True
        End If
    End Sub

    Private Sub frmViewBirthday_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Const mSub As String = "frmViewBirthday_Closing"
        Try
            ' Closing while the list is filling only cancels the fill and keeps the form open; a
            ' second close succeeds.
            If bProgress Then
                e.Cancel = True
                bProgress = False
                Exit Sub
            End If
            bProgress = False
            bBusy = False

        Catch ex As System.Exception
            MsgBox("Error closing contact chooser: " & ex.Message)
        End Try
    End Sub

    Private Sub frmViewBirthday_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const mSub As String = "frmViewBirthday_Load"
        Try
            With lstContacts
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                .Activation = ItemActivation.OneClick
                ' Visible widths are 30%, 31% and 35% of the list width; the ID column gets width
                ' 0 so it stays hidden.
                .Columns.Add(New ColHeader("First", .Width * 3 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Last", .Width * 3.1 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Birthday", .Width * 3.5 / 10, HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            Me.BackColor = clrEditable2

            'Stop all other processes
            RequestProcessesStop()

            bBusy = True
            lblDays.Text = lblDays.Text & Format(DateValue(Now), "Short Date")
            Application.DoEvents()

            ' Selecting the default window raises cmbDays_SelectedValueChanged, which performs the
            ' first fill.
            cmbDays.SelectedItem = "2"

        Catch ex As System.Exception
            If bBusy Then MsgBox("Error loading contact chooser: " & ex.Message)
        End Try
    End Sub

    Private Sub btnShowAll_Click1(ByVal sender As Object, ByVal e As System.EventArgs)
        Const mSub As String = "btnShowAll_Click"
        Try
            ' Unlike Refresh, this simply ignores the request while a fill is running.
            If bProgress Then Exit Sub

            PopulateContactsList(cmbDays.SelectedItem)

        Catch ex As System.Exception
            MsgBox("Error filtering contacts: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        Const mSub As String = "mnuStop_Click"

        bProgress = False

    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        Const mSub As String = "mnuRefresh_Click"
        Try
            ' Refresh during a fill acts as Stop; pressing it again starts a new fill.
            If bProgress Then
                bProgress = False
                Exit Sub
            End If

            PopulateContactsList(cmbDays.SelectedItem)

        Catch ex As System.Exception
            MsgBox("Error refreshing list: " & ex.Message)
        End Try

    End Sub

    Private Sub lstContacts_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContacts.ItemActivate
        Const mSub As String = "lstContacts_ItemActivate"
        Try
            ' A click during a fill only stops the fill; the contact opens on the next activation.
            If bProgress Then
                bProgress = False
                Exit Sub
            End If

            btnViewContact_Click()

        Catch ex As System.Exception
            MsgBox("Error selecting contact: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstContacts.ColumnClick
        SortListOnColumn(lstContacts, e.Column)
    End Sub

    Private Sub cmbDays_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDays.SelectedValueChanged
        Const mSub As String = "ListView1_SelectedIndexChanged"

        ' The index is negative when no item is selected, so there is no filter to apply.
        If cmbDays.SelectedIndex < 0 Then Exit Sub
        Try
            ' Changing the window during a fill is ignored rather than restarting it.
            If bProgress Then Exit Sub

            PopulateContactsList(cmbDays.SelectedItem)

        Catch ex As System.Exception
            MsgBox("Error filtering contacts: " & ex.Message)
        End Try

    End Sub

    Private Sub btnViewContact_Click()
        Const mSub As String = "btnViewContact_Click"
        Dim ofrmProfile As frmProfile
        Dim handle As IntPtr
        Dim i As Integer
        Dim lBup As Integer
        Dim bBup As Boolean

        Try
            ' If RequestProcessesStop returns True, no profile is shown.
            If RequestProcessesStop() Then Exit Sub
            If lstContacts.SelectedIndices.Count = 0 Then Exit Sub

            ' frmProfile is given its contact through the shared lSelItemOID and bSelItemCompany,
            ' so their current values are saved here and restored after the dialog closes.
            lBup = lSelItemOID
            bBup = bSelItemCompany
            lSelItemOID = CType(GetSelectedLVIKey(lstContacts), Integer)
            bSelItemCompany = False

            ' The window active before the modal dialog is recorded so that it can be brought back
            ' to the front afterwards.
            handle = clsSysAPI.GetActiveWindow()
            Cursor.Current = Cursors.WaitCursor
            ofrmProfile = New frmProfile
            Cursor.Current = Cursors.Default
            ofrmProfile.ShowDialog()
            ofrmProfile.Dispose()
            ofrmProfile = Nothing

            i = clsSysAPI.SetForegroundWindow(handle)
            clsSysAPI.SetActiveWindow(handle)

            lSelItemOID = lBup
            bSelItemCompany = bBup
        Catch ex As System.Exception
            MsgBox("Error showing selected contact: " & ex.Message)
        End Try

    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub

End Class
