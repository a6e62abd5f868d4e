Imports InTheHand.PocketOutlook

Public Class frmChooseContacts

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ResizeFormToFitScreen(Me)
    End Sub

#Region "Variables"

    Private bBusy As Boolean
    Private bProgress As Boolean
#End Region

#Region "Subroutines"

    Public Function IsBusy()
        Return bBusy
    End Function

    ''' <summary>
    ''' Only one listing runs at a time. Because the loop calls DoEvents, this sub can be entered
    ''' again while it runs. A second call only clears bProgress, which stops the running loop, and
    ''' starts no new listing.
    ''' </summary>
    Private Sub PopulateContactsList(ByRef sFilter As String)

        If bProgress Then
            'Tell process to stop on next pass
            bProgress = False
            'Exit sub and let previous call continue and exit
            Exit Sub
        End If

        'Set flags
        bProgress = True
        mnuStop.Enabled = True
        mnuRefresh.Enabled = False

        'Clear list
        lstContacts.Items.Clear()

        'Declare variables
        Dim li As ListViewItem
        Dim poiContacts As OutlookItemCollection = Nothing
        Dim pciContact As Contact = Nothing
        Dim sText As String
        Dim sQuote As String
        Dim sRestricted As String
        Dim sSubItems(2) As String

        'Error Handler
        Try

            'Set local variables
            sQuote = Chr(34)
            ' Keeps only contacts that have a non-empty first or last name, so entries with just a
            ' company are left out.
            sRestricted = "[FirstName] <> " & sQuote & sQuote & " Or [LastName] <> " & sQuote & sQuote
            poiContacts = pOLA.Contacts.Items.Restrict(sRestricted)

            'Loop through items
            For Each pciContact In poiContacts

                'Check for exit requets
                If Not bProgress Then Exit For

                'Filter items
                If sFilter = "" Or IsContactShown(pciContact, sFilter) Then

                    'Get subItems
                    sText = GetContactName(pciContact)
                    sSubItems(1) = pciContact.LastName
                    sSubItems(2) = pciContact.CompanyName

                    'Create and add new item
                    li = NewListViewItem(CStr(pciContact.Oid), pciContact.FirstName, ciIconTypePerson, sSubItems)
                    lstContacts.Items.Add(li)

                    'Allow events
                    Application.DoEvents()

                End If

            Next
        Catch ex As Exception
            MsgBox("Error populating contacts list: " & ex.Message)
        Finally
            ' Disposed even when the loop fails or is stopped early.
            If Not poiContacts Is Nothing Then poiContacts.Dispose()
            poiContacts = Nothing
        End Try

        'Clear variables
        li = Nothing
        sSubItems = Nothing

        'Clear flags
        bProgress = False
        ' The menus are reset only while bBusy is set. After Closing clears bBusy, a loop that is
        ' ending leaves the menus as they are.
        If bBusy Then
            mnuStop.Enabled = False
            mnuRefresh.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Clears the filter first, so a refresh always lists every contact.
    ''' </summary>
    Private Sub RefreshForm()

        'Kill running processes
        RequestProcessesStop()

        'Set busy flag
        bBusy = True

        'Clear filter
        txtFilter.Text = ""

        'Populate result list
        PopulateContactsList(txtFilter.Text)

    End Sub


#End Region

#Region "Events"

    Private Sub frmChooseContacts_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        'Declare variables
        Dim li As ListViewItem

        'Error handler
        Try

            ' A close during a listing is cancelled and the listing is stopped, so the user has to
            ' close again to pick a contact.
            If bProgress Then
                'Cancel close
                e.Cancel = True
                bProgress = False
                Exit Sub
            End If

            'Set focus on list item to lose focus from any control
            lstContacts.Focus()

            bProgress = False
            bBusy = False

            li = GetSelectedLVI(lstContacts)
            If Not li Is Nothing Then
                'Store choice in global variable
                iChosenID = CInt(li.SubItems(lstContacts.Columns.Count - 1).Text)
                sChosenText = li.Text
            Else
                ' With no selection the stored ID is 0 and the text is empty.
                iChosenID = 0
                sChosenText = ""
            End If

        Catch ex As Exception
            MsgBox("Error closing contact chooser: " & ex.Message)
        End Try
    End Sub

    Private Sub frmChooseContacts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Err handler
        Try

            'Set up Listview
            With lstContacts
                .LargeImageList = lhIcons
                .SmallImageList = lhIcons
                .Activation = ItemActivation.OneClick
                .FullRowSelect = True
                ' At the designer width of 232 this gives columns of 70, 72 and 81 pixels, leaving
                ' 9 pixels spare.
                .Columns.Add(New ColHeader("First", CInt(.Width * 3.0 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Last", CInt(.Width * 3.1 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("Company", CInt(.Width * 3.5 / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iString))
                .Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
            End With

            'Set backcolor
            Me.BackColor = clrEditable4

            'Populate listbox
            Call RefreshForm()

            Exit Sub
        Catch ex As Exception
            If bBusy Then MsgBox("Error loading contact chooser: " & ex.Message)
        End Try
    End Sub

    Private Sub btnShowAll_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click

        'Err handler
        Try

            If bProgress Then
                'Do nothing
                Exit Sub
            End If

            'Repopulate the list
            btnFilter.Enabled = False
            PopulateContactsList(txtFilter.Text)
            btnFilter.Enabled = True

            Exit Sub
        Catch ex As Exception
            MsgBox("Error filtering contacts: " & ex.Message)
        End Try
    End Sub

    Private Sub mnuStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStop.Click
        bProgress = False
    End Sub

    Private Sub mnuRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click

        'Err handler
        Try

            ' A refresh during a listing only stops it. It does not restart the listing.
            If bProgress Then
                'Process stops. User must click menu again.
                bProgress = False
                Exit Sub
            Else
                'Repopulate the list
                PopulateContactsList(txtFilter.Text)
            End If

        Catch ex As Exception
            MsgBox("Error refreshing list: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContacts.ItemActivate

        'Err handler
        Try

            ' Activation during a listing only stops it and does not close the form.
            If bProgress Then
                'Stop process, then item activate event will fire again
                bProgress = False
                Exit Sub
            End If

            'Just close the form (global vars get set when form closes)
            Me.Close()

        Catch ex As Exception
            MsgBox("Error selecting contact: " & ex.Message)
        End Try
    End Sub

    Private Sub lstContacts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstContacts.ColumnClick

        'Sort list on columnclick
        SortListOnColumn(lstContacts, e.Column)
    End Sub

    Private Sub txtFilter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtFilter_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.LostFocus
        DisableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub
#End Region

End Class
