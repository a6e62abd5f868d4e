' A dialog for editing one feature record from a database table. The caller sets sSQL and the
' column-name fields before the form loads. On load, the form fills the type list and calls
' QueryRS, which reads the row into the controls. Any edit sets the bUpdated flag through the
' change handlers. On closing, the input is checked, and if anything changed the values are
' written back through a dynamic recordset from the same query. Choosing a type rebuilds the
' format list, so the type must be set before the format is read or selected.
Imports InTheHand.Data.Adoce

Public Class frmEditFeature

    ''' <summary>
    ''' Query for the single record being edited. It is used to read in QueryRS, to write in the
    ''' Closing handler, and to get a new CP_ID when no row matches.
    ''' </summary>
    Public sSQL As String
    Public sFldID As String
    ''' <summary>
    ''' Column names in the query's result set. An empty sFldDefValue, sFldDesc or sFldURL hides the
    ''' matching controls and skips that column on both read and write.
    ''' </summary>
    Public sFldName As String
    Public sFldType As String
    Public sFldFormat As String
    Public sFldImp As String
    Public sFldDefValue As String
    Public sFldLookup As String
    Public sFldDesc As String
    Public sFldURL As String

    ''' <summary>
    ''' True once any control changes after QueryRS finishes, and it decides whether closing writes
    ''' to the database. QueryRS resets it because filling the controls fires the same change
    ''' handlers.
    ''' </summary>
    Private bUpdated As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ResizeFormToFitScreen(Me)
    End Sub

    Private Sub frmEditFeature_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.BackColor = clrEditable4

            cmbType.Items.Clear()

            ' Each type's ItemData is a VB type constant, and that constant is what gets stored in
            ' the type column. Percent uses vbArray as its code so it stays distinct from the
            ' numeric types.
            Dim objListItem As New MyList("Text", vbString)
            cmbType.Items.Add(objListItem)
            objListItem = New MyList("Currency", vbCurrency)
            cmbType.Items.Add(objListItem)
            objListItem = New MyList("Percent", vbArray)
            cmbType.Items.Add(objListItem)
            objListItem = New MyList("Number", vbDouble)
            cmbType.Items.Add(objListItem)
            objListItem = New MyList("Integer", vbLong)
            cmbType.Items.Add(objListItem)
            objListItem = New MyList("DateTime", vbDate)
            cmbType.Items.Add(objListItem)
            objListItem = Nothing
            ' The type list must be filled first, because QueryRS selects a type by its stored
            ' code.
            QueryRS()
        Catch ex As Exception
            MsgBox("Error loading feature screen: " & ex.Message)
        End Try

        ' This runs even if loading failed, so the name text is always selected and focused when
        ' the form opens.
        txtName.SelectionStart = 0
        txtName.SelectionLength = Len(txtName.Text)
        txtName.Focus()
    End Sub

    Private Sub frmEditFeature_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim objListItem As MyList

        Try
            ' Each failed check sets e.Cancel so the form stays open, and it returns before
            ' anything is saved.
            If txtName.Text = "" Then
                ShowError("Please set feature name!")
                e.Cancel = True
                Exit Sub
            End If

            If cmbType.SelectedIndex < 0 Then
                ShowError("Please select value type!")
                e.Cancel = True
                Exit Sub
            End If
            If cmbFormat.SelectedIndex < 0 Then
                ShowError("Please select value format!")
                e.Cancel = True
                Exit Sub
            End If

            ' Likely moves focus off the text box so its LostFocus handler runs before saving.
            cmbType.Focus()

            If bUpdated Then
                Dim adoListRS As Recordset

                ' If no row matches the query, a new one is appended and given the ID from
                ' AdoGetID for the same query. Otherwise the first returned row is updated in
                ' place.
                adoListRS = AdoSelectDyn(sSQL)


                If adoListRS.EOF Then
                    adoListRS.AddNew()
                    adoListRS.Fields("CP_ID").Value = AdoGetID(sSQL)
                End If

                adoListRS.Fields(sFldName).Value = txtName.Text

                objListItem = CType(cmbType.Items(cmbType.SelectedIndex), MyList)
                adoListRS.Fields(sFldType).Value = objListItem.ItemData

                objListItem = CType(cmbFormat.Items(cmbFormat.SelectedIndex), MyList)
                ' A negative format code is stored as NULL. QueryRS maps NULL back to the first
                ' format entry.
                If objListItem.ItemData < 0 Then
                    adoListRS.Fields(sFldFormat).Value = DBNull.Value
                Else
                    adoListRS.Fields(sFldFormat).Value = objListItem.ItemData
                End If

                ' If neither the low nor the normal option is checked, ciImpHigh is written. So
                ' high is the fallback.
                If optImpLow.Checked = True Then
                    adoListRS.Fields(sFldImp).Value = ciImpLow
                ElseIf optImpNormal.Checked = True Then
                    adoListRS.Fields(sFldImp).Value = ciImpNormal
                Else
                    adoListRS.Fields(sFldImp).Value = ciImpHigh
                End If

                If sFldDesc <> "" Then adoListRS.Fields(sFldDesc).Value = txtDesc.Text
                If sFldDefValue <> "" Then adoListRS.Fields(sFldDefValue).Value = txtDefValue.Text

                ' The hyperlink flag is stored as 1 when checked and 0 when not.
                If sFldURL <> "" Then   'flag to hold if value field has hyperlink
                    If cbURL.Checked = True Then
                        adoListRS.Fields(sFldURL).Value = 1
                    Else
                        adoListRS.Fields(sFldURL).Value = 0
                    End If
                End If

                adoListRS.Update()
                adoListRS.Close()
                adoListRS = Nothing
                objListItem = Nothing
            End If

        Catch ex As Exception
            MsgBox("Error closing feature screen: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the record named by sSQL into the controls, or resets them to defaults when the query
    ''' returns no rows. Both paths end by clearing bUpdated.
    ''' </summary>
    Public Sub QueryRS()
        Dim adoRs As Recordset
        Dim nTmp As Integer
        Dim nTmp2 As Object

        adoRs = AdoSelect(sSQL)

        If Not sFldDefValue = "" Then
            lblDefValue.Visible = True
            txtDefValue.Visible = True
        Else
            lblDefValue.Visible = False
            txtDefValue.Visible = False
        End If
        If Not sFldDesc = "" Then
            lblDesc.Visible = True
            txtDesc.Visible = True
        Else
            lblDesc.Visible = False
            txtDesc.Visible = False
        End If
        If Not sFldURL = "" Then
            lblURL.Visible = True
            cbURL.Visible = True
        Else
            lblURL.Visible = False
            cbURL.Visible = False
        End If

        If adoRs.EOF = False Then

            txtName.Text = adoRs.Fields(sFldName).Value

            nTmp = adoRs.Fields(sFldType).Value

            ' Selecting the type fires cmbType_SelectedIndexChanged, which rebuilds cmbFormat.
            ' That is why the stored format can be selected on the next line.
            SetComboListIndex(cmbType, nTmp)

            If IsDBNull(adoRs.Fields(sFldFormat).Value) = False Then
                SetComboListIndex(cmbFormat, adoRs.Fields(sFldFormat).Value)
            Else
                ' A NULL format selects the first entry of the list that was just built. For
                ' example, a DateTime feature with NULL format shows the general date entry, code
                ' 0.
                cmbFormat.SelectedIndex = 0
            End If

            nTmp = adoRs.Fields(sFldImp).Value
            ' Any importance value other than the low or normal constants shows as high, which
            ' matches how the Closing handler writes the fallback.
            If nTmp = ciImpLow Then
                optImpLow.Checked = True
            Else
                If nTmp = ciImpNormal Then
                    optImpNormal.Checked = True
                Else
                    optImpHigh.Checked = True
                End If
            End If
            If sFldURL <> "" Then
                ' A NULL flag reads as 0, and any nonzero value checks the box.
                nTmp2 = NullVal(adoRs.Fields(sFldURL).Value, 0)
                If nTmp2 = 0 Then
                    cbURL.Checked = False
                Else
                    cbURL.Checked = True
                End If
            End If

            If Not sFldDefValue = "" Then txtDefValue.Text = NullVal(adoRs.Fields(sFldDefValue).Value, "")
            If Not sFldLookup = "" Then txtLookup.Text = NullVal(adoRs.Fields(sFldLookup).Value, "")
            If Not sFldDesc = "" Then txtDesc.Text = NullVal(adoRs.Fields(sFldDesc).Value, "")

        Else
            txtName.Text = ""
            ' Selecting index 0 picks Text. That fires the type handler, which fills cmbFormat
            ' with its single entry.
            cmbType.SelectedIndex = 0
            optImpNormal.Checked = True
            txtDefValue.Text = ""
            txtLookup.Text = ""
            txtDesc.Text = ""
            cbURL.Checked = False
        End If

        adoRs.Close()
        adoRs = Nothing

        ' Cleared last, after all the control assignments above have set it through their change
        ' handlers.
        bUpdated = False
    End Sub

    Private Sub optImpHigh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optImpHigh.Click
        bUpdated = True
    End Sub

    Private Sub optImpLow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optImpLow.Click
        bUpdated = True
    End Sub

    Private Sub optImpNormal_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optImpNormal.Click
        bUpdated = True
    End Sub

    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        bUpdated = True
    End Sub

    Private Sub cmbFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbFormat.SelectedIndexChanged
        bUpdated = True
    End Sub

    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        Dim objListItem As MyList

        Try
            ' Skips the -1 index that appears while the list is cleared or has nothing selected.
            If cmbType.SelectedIndex < 0 Then Exit Sub
            bUpdated = True

            ' Clearing leaves SelectedIndex at -1, so the first entry is picked at the end. This
            ' also discards any format from the previous type.
            cmbFormat.Items.Clear()
            objListItem = CType(cmbType.Items(cmbType.SelectedIndex), MyList)

            ' Non-date types get a single format with code 0, labelled with a sample value in the
            ' current locale's format. DateTime gets five formats, codes 0 to 4, each labelled
            ' with the current time in that style.
            Select Case objListItem.ItemData
                Case vbString
                    objListItem = New MyList("Text", 0)
                    cmbFormat.Items.Add(objListItem)

                Case vbCurrency
                    objListItem = New MyList("General - " + FormatCurrency(12345.67), 0)
                    cmbFormat.Items.Add(objListItem)

                Case vbArray
                    objListItem = New MyList("General - " + FormatPercent(0.1234), 0)
                    cmbFormat.Items.Add(objListItem)

                Case vbDouble
                    objListItem = New MyList("General - " + FormatNumber(12345.67), 0)
                    cmbFormat.Items.Add(objListItem)

                Case vbLong
                    ' The arguments request no decimal places, a leading zero, no parentheses for
                    ' negatives, and digit grouping, so the sample shows the integer 12345
                    ' grouped.
                    objListItem = New MyList("General - " + FormatNumber(12345, 0, TriState.True, TriState.False, TriState.True), 0)
                    cmbFormat.Items.Add(objListItem)

                Case vbDate
                    objListItem = New MyList(FormatDateTime(Now, DateFormat.GeneralDate), 0)
                    cmbFormat.Items.Add(objListItem)
                    objListItem = New MyList(FormatDateTime(Now, DateFormat.LongDate), 1)
                    cmbFormat.Items.Add(objListItem)
                    objListItem = New MyList(FormatDateTime(Now, DateFormat.ShortDate), 2)
                    cmbFormat.Items.Add(objListItem)
                    objListItem = New MyList(FormatDateTime(Now, DateFormat.LongTime), 3)
                    cmbFormat.Items.Add(objListItem)
                    objListItem = New MyList(FormatDateTime(Now, DateFormat.ShortTime), 4)
                    cmbFormat.Items.Add(objListItem)
            End Select

            If cmbFormat.SelectedIndex < 0 Then cmbFormat.SelectedIndex = 0

            objListItem = Nothing

        Catch ex As Exception
            MsgBox("Error setting type: " & ex.Message)
        End Try
    End Sub

    Private Sub txtDesc_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDesc.TextChanged
        bUpdated = True
    End Sub

    Private Sub txtDefValue_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDefValue.TextChanged
        bUpdated = True
    End Sub

    Private Sub txtLookup_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtLookup.TextChanged
        bUpdated = True
    End Sub

    Private Sub cbURL_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbURL.CheckStateChanged
        bUpdated = True
    End Sub

    Private Sub txtDefValue_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDefValue.GotFocus
        ' EnableSIP is called while one of the four text boxes has focus, and DisableSIP when it
        ' loses focus.
        EnableSIP(sipObj)
    End Sub

    Private Sub txtDefValue_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDefValue.LostFocus
        DisableSIP(sipObj)
    End Sub

    Private Sub txtDesc_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtDesc_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.LostFocus
        DisableSIP(sipObj)
    End Sub

    Private Sub txtLookup_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLookup.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtLookup_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLookup.LostFocus
        DisableSIP(sipObj)
    End Sub

    Private Sub txtName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.LostFocus
        DisableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ' The form's caption is passed as the help topic.
        ShowHelp(Me.Text, "")
    End Sub
End Class
