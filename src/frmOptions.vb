' Lets the user choose which detail fields are visible for the selected company or person, and set
' two default options. Load sets up the list, picks a bit flag for the item kind and calls
' RefreshForm, which reads stored options into the controls. Each change is saved as soon as it
' happens, in inverted form, so a checked box is stored as false or as a cleared bit. The selected
' detail key is kept in a field so that RefreshForm can restore the selection.
Option Explicit On 

Public Class frmOptions

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ResizeFormToFitScreen(Me)

    End Sub

    ''' <summary>
    ''' Key of the last selected detail, which RefreshForm reapplies to the list.
    ''' </summary>
    Private sSelDetail As String
    ''' <summary>
    ''' Bit this form owns in each detail's stored option value: Load sets it to 2 for a company or
    ''' 1 for a person, so both kinds share one number.
    ''' </summary>
    Private iFlag As Integer = 0
    Private Sub frmOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            With lstDetails
                .FullRowSelect = True
                .CheckBoxes = True
                .HeaderStyle = ColumnHeaderStyle.None
                ' The detail text takes about 91% of the width, and the ID column has zero width
                ' so it holds the key without showing it.
                .Columns.Add("Detail", CInt(.Width * 9.1 / 10), HorizontalAlignment.Left)
                .Columns.Add("ID", 0, HorizontalAlignment.Left)
                .HeaderStyle = ColumnHeaderStyle.None
            End With

            Me.BackColor = modGlobals.clrEditable3

            Dim sText As String
            sText = "Please check the fields you like to be visible for "
            If modGlobals.bSelItemCompany Then
                iFlag = 2
                sText = sText & "a company"
            Else
                iFlag = 1
                sText = sText & "a person"
            End If
            lblName.Text = sText

            RefreshForm()

        Catch ex As Exception
            MsgBox("Error loading options screen: " & ex.Message)
        End Try
    End Sub

    Private Sub RefreshForm()
        If lSelItemOID = 0 Then
            'Nothing has been selected yet, so close the form
            Me.Close()
        Else

            ' Stored values are negated for display, so a stored false shows as checked, and the
            ' CheckStateChanged handlers negate again when saving.
            Me.cbDefaultShowAll.Checked = Not GetBoolContactOption("DefaultShowAll", modGlobals.bSelItemCompany)
            Me.cbDefaultAllowEditable.Checked = Not GetBoolContactOption("DefaultAllowEditing", modGlobals.bSelItemCompany)

            PopulateOptionsList(lstDetails, modGlobals.bSelItemCompany)

            SetListViewSelection(lstDetails, sSelDetail)
        End If
    End Sub

    Private Sub lstDetails_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDetails.SelectedIndexChanged

        Try
            If lstDetails.SelectedIndices.Count = 0 Then Exit Sub
            If RequestProcessesStop() Then Exit Sub
            sSelDetail = GetSelectedLVIKey(lstDetails)
        Catch ex As Exception
            MsgBox("Error selecting detail: " & ex.Message)
        End Try

    End Sub

    Private Sub lstDetails_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstDetails.ItemCheck
        Try
            'This code checks the detail that is clicked on.
            'This behavior is kind of flopped,
            'but I can't get the checks to work the other way.

            Dim sDetailName As String, sOption As String, iOptionValue As Integer
            sDetailName = lstDetails.Items(e.Index).Text
            sOption = GetOption(sDetailName)
            iOptionValue = 0
            ' An option that has never been set counts as 0, so the detail is visible for both
            ' kinds.
            If Len(sOption) > 0 Then
                iOptionValue = CInt(sOption)
            End If

            ' A set bit hides the detail for this kind of item. For example, with a stored value
            ' of 3, checking the detail for a company gives 3 And Not 2 = 1, and unchecking it for
            ' a person gives 1 Or 1 = 1.
            If e.NewValue = CheckState.Checked Then
                iOptionValue = iOptionValue And Not iFlag
            Else
                iOptionValue = iOptionValue Or iFlag
            End If
            SetOption(sDetailName, CStr(iOptionValue))

        Catch ex As Exception
            MsgBox("Error checking detail: " & ex.Message)
        End Try
    End Sub

    Private Sub cbDefaultShowAll_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDefaultShowAll.CheckStateChanged
        Try
            SetBoolContactOption("DefaultShowAll", Not cbDefaultShowAll.Checked, modGlobals.bSelItemCompany)
        Catch ex As Exception
            MsgBox("Error checking option: " & ex.Message)
        End Try
    End Sub

    Private Sub cbDefaultAllowEditable_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDefaultAllowEditable.CheckStateChanged
        Try
            SetBoolContactOption("DefaultAllowEditing", Not cbDefaultAllowEditable.Checked, modGlobals.bSelItemCompany)
        Catch ex As Exception
            MsgBox("Error checking option: " & ex.Message)
        End Try
    End Sub

    Private Sub frmOptions_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Closing is refused while RequestProcessesStop returns True, the same test that ignores
        ' selection changes.
        If RequestProcessesStop() Then e.Cancel = True
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub
End Class
