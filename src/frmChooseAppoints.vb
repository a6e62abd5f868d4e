' A Pocket Outlook appointment picker: on load it sets up four list columns (name, start, end,
' hidden ID) and fills the list from the calendar, optionally filtered by the text box. The fill
' loop yields to the UI with DoEvents, so the shared bProgress flag lets Stop, Refresh, item
' activation, closing or a second fill request stop a running fill. A real close writes the
' selected row's ID and text to iChosenID and sChosenText, or 0 and empty when nothing is
' selected.
Imports InTheHand.PocketOutlook
Imports Microsoft.WindowsCE.Forms

Public Class frmChooseAppoints

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Make sure the form will fit on the screen
        Call ResizeFormToFitScreen(Me)
        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Variables"
    ''' <summary>
    ''' Set true by RefreshForm and false on close; PopulateList re-enables Refresh and disables
    ''' Stop at the end only when this is true.
    ''' </summary>
    Private bBusy As Boolean
    ''' <summary>
    ''' True while PopulateList iterates; clearing it from any handler makes the loop exit before
    ''' the next appointment.
    ''' </summary>
    Private bProgress As Boolean
#End Region

#Region "Subs"
	Public Function IsBusy()
		Return bBusy
	End Function

	Private Sub PopulateList(ByRef sFilter As String)
		' A call during a running fill starts no new fill; it clears the flag, which stops the
		' running loop, and returns.
		If bProgress = True Then
			bProgress = False
			Return
		End If
		bProgress = True
		'Notify the user that I'm busy
		mnuStop.Enabled = True
		mnuRefresh.Enabled = False

		Dim lviItem As ListViewItem
		Dim oApp As Appointment
		Dim sName, sInformation(2) As String
		Dim iIcon As Integer
		lstContacts.Items.Clear()

		oApp = Nothing
		sInformation = New String(2) {}
		'browse through the appointments
		Try
			For Each oApp In pOLA.Calendar.Items
				If bProgress = False Then Exit For
				sName = GetAppointName(oApp)
				iIcon = GetAppointIcon(oApp)
				' An empty filter shows every appointment; otherwise IsAppointmentShown decides.
				' Slots 1 and 2 get the start and end text, blank when IsDateOk rejects the date.
				If sFilter = "" Or IsAppointmentShown(oApp, sFilter) = True Then
					If IsDateOk(oApp.Start) = True Then
						sInformation(1) = GetGeneralDate(oApp.Start, True)
					Else
						sInformation(1) = ""
					End If
					If IsDateOk(oApp.End) = True Then
						sInformation(2) = GetGeneralDate(oApp.End, True)
					Else
						sInformation(2) = ""
					End If
					' The close handler parses the item's last subitem as the ID, so the Oid must
					' end up there.
					lviItem = NewListViewItem(oApp.Oid, sName, iIcon, sInformation)
					lstContacts.Items.Add(lviItem)
					' Lets Stop and other handlers run mid-loop and clear bProgress.
					Application.DoEvents()
				End If
			Next
		Catch ex As Exception
			MsgBox("Error populating appointments list: " & ex.Message)
		End Try
		lviItem = Nothing
		sInformation = Nothing
		bProgress = False
		If bBusy = True Then
			mnuStop.Enabled = False
			mnuRefresh.Enabled = True
		End If
	End Sub

	Private Sub RefreshForm()
		'Stop everything else
		Call RequestProcessesStop()
		bBusy = True
		txtFilter.Text = ""
		Call Me.PopulateList(txtFilter.Text)
	End Sub

	Private Sub frmChooseAppoints_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		Dim lviNew As ListViewItem
		Try
			' Closing during a fill is refused and only stops the fill; the user must close again.
			If bProgress = True Then
				e.Cancel = True
				bProgress = False
				Return
			End If
			lstContacts.Focus()
			bProgress = False
			bBusy = False
			lviNew = GetSelectedLVI(lstContacts)
			If Not (lviNew Is Nothing) Then
				' A non-numeric last subitem makes CInt throw; the catch reports it and leaves
				' iChosenID and sChosenText unchanged.
				iChosenID = CInt(lviNew.SubItems(lstContacts.Columns.Count - 1).Text)
				sChosenText = lviNew.Text
			Else
				iChosenID = 0
				sChosenText = ""
			End If
		Catch ex As Exception
			MsgBox("Error closing appointment chooser: " & ex.Message)
		End Try
	End Sub

	Private Sub frmChooseAppoints_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			With lstContacts
				.LargeImageList = lhIcons
				.SmallImageList = lhIcons
				.Activation = ItemActivation.OneClick
				.FullRowSelect = True
				' Widths are fractions of the list width: for 240 pixels, 137, 96 and 41; the ID
				' column is zero-width, so it is hidden.
				.Columns.Add(New ColHeader("Appointment", CInt((.Width * 5.7) / 10), HorizontalAlignment.Left, True, ColHeader.eDataType.iString))
				.Columns.Add(New ColHeader("Starts", CInt((.Width * 4) / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
				.Columns.Add(New ColHeader("Ends", CInt((.Width * 1.7) / 10), HorizontalAlignment.Left, False, ColHeader.eDataType.iDate))
				.Columns.Add(New ColHeader("ID", 0, HorizontalAlignment.Left, False, ColHeader.eDataType.iInteger))
			End With
			Me.BackColor = clrEditable4
			Call RefreshForm()
		Catch ex As Exception
			' Errors are reported only once RefreshForm has set bBusy.
			If bBusy = True Then
				MsgBox("Error loading appointment chooser: " & ex.Message)
			End If
		End Try
	End Sub

	Private Sub btnShowAll_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
		Try
			If bProgress = True Then Return
			' Disabling the button stops DoEvents from delivering a second click while this fill
			' runs.
			btnFilter.Enabled = False
			PopulateList(txtFilter.Text)
			btnFilter.Enabled = True
		Catch ex As Exception
			MsgBox("Error filtering appointments: " & ex.Message)
		End Try
	End Sub

	Private Sub mnuStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStop.Click
		bProgress = False
	End Sub

	Private Sub mnuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRefresh.Click
		Try
			' During a fill, Refresh acts as Stop.
			If bProgress = True Then
				bProgress = False
				Return
			End If
			PopulateList(txtFilter.Text)
		Catch ex As Exception
			MsgBox("Error refreshing list: " & ex.Message)
		End Try
	End Sub

	Private Sub lstContacts_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstContacts.ItemActivate
		Try
			' During a fill, activating an item stops the fill instead of closing.
			If bProgress = True Then
				bProgress = False
				Return
			End If
			Me.Close()
		Catch ex As Exception
			MsgBox("Error selecting appointment: " & ex.Message)
		End Try
	End Sub

	Private Sub lstContacts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstContacts.ColumnClick
		SortListOnColumn(lstContacts, e.Column)
	End Sub

	Private Sub lblFilter_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblFilter.ParentChanged

	End Sub

	Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged

	End Sub

	Private Sub txtFilter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.GotFocus
		' The input panel is shown only while the filter box has focus.
		EnableSIP(sipObj)
	End Sub

	Private Sub txtFilter_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.LostFocus
		DisableSIP(sipObj)
	End Sub
#End Region

	Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
		Call ShowHelp(Me.Text, "")
	End Sub
End Class
