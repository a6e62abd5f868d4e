' Lists Pocket Outlook contacts whose anniversary falls within a chosen number of days from today,
' and opens a profile dialog for a contact the user taps. Loading sets up the list columns and
' then selects "2" in the day combo, whose change handler fills the list through
' PopulateContactsList. Two flags coordinate the handlers: bProgress marks a fill in progress, and
' bBusy is set after loading and cleared when the form really closes. Because the fill loop calls
' DoEvents, other handlers can run mid-fill, and Stop, Refresh, tapping an item or closing then
' clear bProgress so the loop exits on its next pass.
Imports InTheHand.PocketOutlook

Public Class frmViewAnniversaries

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ResizeFormToFitScreen(Me)
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Set true at the end of the load setup and cleared on a close that happens while no fill is
    ''' running; after a fill, the menus are re-enabled only while it is true.
    ''' </summary>
    Private bBusy As Boolean
    ''' <summary>
    ''' True while PopulateContactsList is filling the list; other handlers set it False to ask the
    ''' running loop to stop.
    ''' </summary>
    Private bProgress As Boolean
    ''' <summary>
    ''' Has no declared return type, so it returns bBusy as an Object.
    ''' </summary>
    Public Function IsBusy()
        IsBusy = bBusy
    End Function
    ''' <summary>
    ''' sFilter is a day count as text; an empty string or one not starting with a digit shows every
    ''' contact with a valid anniversary.
    ''' </summary>
    Private Sub PopulateContactsList(ByRef sFilter As String)
        Dim objItms As OutlookItemCollection
        Dim lvItm As System.Windows.Forms.ListViewItem
        Dim oCnt As Contact

        ' A call that arrives while a fill is already running stops that fill and returns without
        ' starting a new one.
        If bProgress Then
            bProgress = False
            Exit Sub
        End If


        bProgress = True
        'User may monkey with this again
        mnuStop.Enabled = True
        mnuRefresh.Enabled = False
        lstContacts.Items.Clear()

        objItms = Nothing
        oCnt = Nothing
        Dim vSubItms(2) As String
        Try
            ' NOTE: Outlook imposes a limit of 32KB on this string; however it is unlikely
            '   that Smarty will pose that problem.
            Dim sQuote As String = """"
            ' Keeps only contacts with a non-empty first or last name; each pair of sQuote
            ' characters puts an empty quoted string into the filter text.
            Dim sRestr As String = "[FirstName] <> " & sQuote & sQuote & " Or [LastName] <> " & sQuote & sQuote

            objItms = pOLA.Contacts.Items.Restrict(sRestr)

            Dim iFilter As Integer = -1
            ' VBP required something like this
            If Len(sFilter) > 0 Then
                If Char.IsDigit(sFilter.Chars(0)) Then
                    ' For example "2" gives iFilter = 2; text that starts with a digit but is not
                    ' a whole number makes CInt throw, and the Catch below reports it.
                    iFilter = CInt(sFilter)
                End If
            End If

            ' bProgress is checked at the top of each pass, so a stop request takes effect only
            ' between contacts.
            For Each oCnt In objItms        ' NOTE: long time between iterations here
                'this allows the next process to initiate
                If bProgress = False Then
                    Exit For
                End If
                If IsDateOk(oCnt.Anniversary) Then
                    Dim dtNext As Date
                    Dim dtThen As Date
                    ' Builds this year's and next year's occurrence of the anniversary. With today
                    ' Dec 30 and an anniversary of Jan 3, lDaysThen is negative but lDaysNext is
                    ' 4, so a filter of 7 still shows it. DateSerial rolls Feb 29 over to Mar 1 in
                    ' a non-leap year.
                    dtThen = DateSerial(DateAndTime.Year(Now), DateAndTime.Month(oCnt.Anniversary), DateAndTime.Day(oCnt.Anniversary))
                    dtNext = DateSerial(DateAndTime.Year(Now) + 1, DateAndTime.Month(oCnt.Anniversary), DateAndTime.Day(oCnt.Anniversary))
                    ' DateValue drops the time of day, so the differences count whole calendar
                    ' days.
                    Dim dtNow As Date = DateValue(Now)

                    ' Let -1 represent "infinite" span
                    Dim lDaysThen As Integer = DateDiff(DateInterval.Day, dtNow, dtThen)
                    Dim lDaysNext As Integer = DateDiff(DateInterval.Day, dtNow, dtNext)
                    'check it only once
                    If (iFilter = -1) Or ((lDaysThen >= 0) And (lDaysThen <= iFilter)) Or ((lDaysNext >= 0) And (lDaysNext <= iFilter)) Then
                        Dim sNm As String = GetContactName(oCnt)
                        vSubItms(1) = oCnt.LastName
                        vSubItms(2) = Format(oCnt.Anniversary, "Short Date")
                        ' The contact's Oid is passed as the item key; btnViewContact_Click reads
                        ' it back as an integer through GetSelectedLVIKey.
                        lvItm = NewListViewItem(CStr(oCnt.Oid), oCnt.FirstName, ciIconTypePerson, vSubItms)
                        lstContacts.Items.Add(lvItm)
                        'just in case
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            Next        ' contact in restricted items

        Catch ex As System.Exception
            MsgBox("Error populating anniversaries list: " & ex.Message)
        Finally
            ' Disposing in Finally releases the collection whether the loop finished, was stopped
            ' or failed.
            If objItms IsNot Nothing Then objItms.Dispose()
            objItms = Nothing
        End Try
        lvItm = Nothing
        vSubItms = Nothing
        bProgress = False
        ' After the form has closed, bBusy is False, so the menus are left as they are.
        If bBusy Then
            mnuStop.Enabled = False
            mnuRefresh.Enabled = True
        End If
    End Sub
    Private Sub frmViewAnniversaries_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            ' Closing during a fill cancels the close and stops the fill; a later close with no
            ' fill running goes through and clears both flags.
            If bProgress Then
                e.Cancel = True
                bProgress = False
            Else
                bProgress = False
                bBusy = False
            End If
        Catch ex As System.Exception
            MsgBox("Error closing contact chooser: " & ex.Message)
        End Try
    End Sub

    Private Sub frmViewAnniversaries_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            With lstContacts
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .FullRowSelect = True
                .Activation = System.Windows.Forms.ItemActivation.OneClick
                ' The visible columns take 30%, 31% and 35% of the list width, and the zero-width
                ' ID column stays hidden.
                .Columns.Add(New ColHeader("First", CInt(.Width * 3 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Last", CInt(.Width * 3.1 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Anniversary", CInt(.Width * 3.5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
                'Sorry - must be last to size correctly
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With
            Me.BackColor = clrEditable2
            ' The return value of RequestProcessesStop is not used here.
            RequestProcessesStop()
            bBusy = True
            Me.lblDays.Text = Me.lblDays.Text & Format(DateValue(Now), "Short Date")
            ' Lets the form repaint before the combo selection below raises SelectedValueChanged
            ' and starts the first fill.
            System.Windows.Forms.Application.DoEvents()
            ' Start listing upcoming enniversaries for the next few days
            Me.cmbDays.SelectedItem = "2"
        Catch ex As System.Exception
            If bBusy Then
                MsgBox("Error loading contact chooser: " & ex.Message)
            End If
        End Try
    End Sub

    Private Sub btnShowAll_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Ignored while a fill is running, rather than stopping it.
            If bProgress Then
                Exit Sub
            End If
            With Me.cmbDays
                PopulateContactsList(.SelectedItem)
            End With
        Catch ex As System.Exception
            MsgBox("Error filtering contacts: " & ex.Message)
        End Try
    End Sub
    Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        bProgress = False
    End Sub
    Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
        Try
            ' Refresh acts as a toggle: during a fill it stops the fill, and otherwise it refills
            ' with the current day count.
            If bProgress Then
                bProgress = False
            Else
                With Me.cmbDays
                    PopulateContactsList(.SelectedItem)
                End With
            End If
        Catch ex As System.Exception
            MsgBox("Error refreshing list: " & ex.Message)
        End Try
    End Sub
    Private Sub lstContacts_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContacts.ItemActivate
        Try
            ' Tapping an item during a fill only stops the fill; a second tap opens the contact.
            If bProgress Then
                bProgress = False
            Else
                btnViewContact_Click()
            End If
        Catch ex As System.Exception
            MsgBox("Error selecting contact: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstContacts.ColumnClick
        SortListOnColumn(lstContacts, e.Column)
    End Sub

    Private Sub cmbDays_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDays.SelectedValueChanged
        ' A negative index means nothing is selected, so there is no filter to apply.
        If cmbDays.SelectedIndex < 0 Then Exit Sub
        Try
            If bProgress Then
                Exit Sub
            End If
            With Me.cmbDays
                PopulateContactsList(.SelectedItem)
            End With
        Catch ex As System.Exception
            MsgBox("Error filtering contacts: " & ex.Message)
        End Try
    End Sub

    Private Sub btnViewContact_Click()
        Dim oProf As frmProfile
        Dim iRes As Integer
        Dim hActive As IntPtr
        Dim lIDSav As Integer
        Dim bCoSav As Boolean

        Try
            ' Does nothing when RequestProcessesStop returns True or no row is selected.
            If RequestProcessesStop() Then Exit Sub
            If lstContacts.SelectedIndices.Count = 0 Then Exit Sub

            ' The shared selection values are saved here, set to the chosen contact before
            ' frmProfile is created, and put back after the dialog closes.
            lIDSav = lSelItemOID
            bCoSav = bSelItemCompany
            lSelItemOID = CInt(GetSelectedLVIKey(lstContacts))
            bSelItemCompany = False
            ' The window that was active is captured so that focus can be returned to it once the
            ' modal profile dialog closes.
            hActive = GetActiveWindow()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            oProf = New frmProfile
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            oProf.ShowDialog()
            oProf.Dispose()
            oProf = Nothing
            iRes = SetForegroundWindow(hActive)
            SetActiveWindow(hActive)
            lSelItemOID = lIDSav    ' VBP return the var to the original state
            bSelItemCompany = bCoSav
        Catch ex As System.Exception
            MsgBox("Error showing selected contact: " & ex.Message)
        End Try
    End Sub


    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub
End Class
