' Calculates simple interest between two dates: the user picks a start and end date, a unit, a
' base sum and a yearly percent, and the form shows the span in that unit plus the interest and
' the total. On load, two date pickers are created and put in the places of designer labels,
' colors are set and the form is reset. CalcDateFin does all the work and is called from the date,
' text box, combo and menu handlers. bMyAction is shared state that stops CalcDateFin from running
' while ClearCalculator writes the controls. InitDatePickers must run before any handler touches
' dtpFrom or dtpTo.
Option Explicit On

Imports Microsoft.WindowsCE.Forms

Public Class frmDateFinCalc

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend WithEvents dtpFrom As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents dtpTo As SolviRa.DateTimePickerControl.DateTimePicker

    ''' <summary>
    ''' True while ClearCalculator sets control values, so the change events those writes raise do
    ''' not recalculate from half-reset inputs.
    ''' </summary>
    Private bMyAction As Boolean = False

    ''' <summary>
    ''' Puts the picker in the label's parent at the label's location and size, then removes and
    ''' disposes the label, so the label is only a layout placeholder and must not be used after
    ''' this call.
    ''' </summary>
    Private Sub SetupDatePicker(ByRef picker As SolviRa.DateTimePickerControl.DateTimePicker, ByRef lblOrig As System.Windows.Forms.Label)

        lblOrig.Parent.Controls.Add(picker)
        lblOrig.Visible = False

        With picker
            .Location = lblOrig.Location
            .Size = lblOrig.Size
        End With

        lblOrig.Parent.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub

    Private Sub InitDatePickers()
        dtpFrom = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(dtpFrom, lblDatePickerFrom)

        dtpTo = New SolviRa.DateTimePickerControl.DateTimePicker
        SetupDatePicker(dtpTo, lblDatePickerTo)
    End Sub

    ' name: frmDateFinCalc_Load
    ' desc: handle Load event
    Private Sub frmDateFinCalc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The pickers must exist before ClearCalculator sets their values.
        InitDatePickers()

        ' setup colors
        Me.BackColor = clrEditable2
        lblDateCalc.BackColor = clrEditable3
        lblIntCalc.BackColor = clrEditable3
        lblTotalCalc.BackColor = clrEditable3

        ClearCalculator()
    End Sub

    ' name: ClearCalculator
    ' desc: clear values
    Private Sub ClearCalculator()
        bMyAction = True

        ' set date (midnight)
        dtpFrom.Value = DateValue(CStr(Now))
        ' Both pickers start on the same day, so the first calculation gives a span of 0 and
        ' interest of 0.
        dtpTo.Value = DateValue(CStr(Now))

        ' set in
        cmbIn.SelectedIndex = 0

        ' set displays
        lblDateCalc.Text = "0"
        txtSum.Text = ""
        txtIntPercent.Text = ""
        lblIntCalc.Text = Format(CDbl(0), "Currency")
        lblTotalCalc.Text = Format(CDbl(0), "Currency")

        bMyAction = False
    End Sub

    ' name: CalcDateFin
    Private Sub CalcDateFin()
        Dim intNumUnits As Integer      ' number of units request (e.g, 5)
        Dim intTotalNumDays As Integer  ' naumber of days
        Dim dblIntPercent As Double     ' int percent
        Dim dblSum As Double            ' base money
        Dim dblIntCalc As Double        ' int calc

        If bMyAction = True Then Exit Sub

        Try
            ' The interest always uses this plain day count, whatever unit cmbIn shows; the unit
            ' only changes the number displayed. If To is before From the count is negative, and
            ' so is the interest.
            intTotalNumDays = CInt(DateDiff(DateInterval.DayOfYear, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

            ' determine number of days
            intNumUnits = 0
            ' intNumUnits holds the count in the chosen unit. The strings here
            ' must match the items added to cmbIn in the designer, or the count stays 0.
            Select Case cmbIn.SelectedItem
                Case "days"
                    intNumUnits = CInt(DateDiff(DateInterval.DayOfYear, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

                Case "weeks"
                    ' WeekOfYear counts Sunday-started week boundaries crossed, so a Saturday to
                    ' the next Sunday gives 1 week.
                    intNumUnits = CInt(DateDiff(DateInterval.WeekOfYear, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

                Case "months"
                    ' Months count month boundaries crossed: Jan 31 to Feb 1 gives 1.
                    intNumUnits = CInt(DateDiff(DateInterval.Month, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

                Case "quarters"
                    intNumUnits = CInt(DateDiff(DateInterval.Quarter, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

                Case "years"
                    intNumUnits = CInt(DateDiff(DateInterval.Year, dtpFrom.Value, dtpTo.Value, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))

            End Select

            ' # days
            lblDateCalc.Text = CStr(intNumUnits)

            ' read current values
            dblSum = 0
            dblIntPercent = 0

            ' read base money
            If Len(txtSum.Text) > 0 Then
                Try
                    ' A value Double.Parse rejects is swallowed and the sum stays 0, so bad input
                    ' shows as zero interest rather than an error.
                    dblSum = Double.Parse(txtSum.Text)
                Catch exError1 As Exception
                End Try
            End If

            ' read int percent
            If Len(txtIntPercent.Text) > 0 Then
                Try
                    ' The percent is entered as a whole number: 6 becomes 0.06.
                    dblIntPercent = Double.Parse(txtIntPercent.Text) / 100
                Catch exError2 As Exception
                End Try
            End If

            ' calc
            dblIntCalc = (dblSum * dblIntPercent * intTotalNumDays / 360.0)

            ' show calc
            lblIntCalc.Text = Format(dblIntCalc, "Currency")
            ' The interest above uses a 360-day year: 1000 at 6 over 90 days gives 1000 * 0.06 *
            ' 90 / 360 = 15, so the total shows 1015 in the current culture's currency format.
            lblTotalCalc.Text = Format(dblSum + dblIntCalc, "Currency")
        Catch exError As Exception
            ' Errors from the date math or formatting end here; the parse errors above never reach
            ' this handler.
            MsgBox("Error performing calculation: " & exError.Message)
        End Try

    End Sub


    Private Sub dtpFrom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpFrom.ValueChanged
        CalcDateFin()
    End Sub


    ''' <summary>
    ''' For the To picker, recalculation is wired to Click, while the From picker uses ValueChanged.
    ''' </summary>
    Private Sub dtpTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpTo.Click
        CalcDateFin()
    End Sub

    ''' <summary>
    ''' Leaving a text box is what commits its value: the sum and percent are recalculated on
    ''' LostFocus, not per keystroke. This DisableSIP pairs with EnableSIP in the GotFocus handlers.
    ''' </summary>
    Private Sub txtSum_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSum.LostFocus
        DisableSIP(sipObj)
        CalcDateFin()
    End Sub

    Private Sub txtIntPercent_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIntPercent.LostFocus
        DisableSIP(sipObj)
        CalcDateFin()
    End Sub

    Private Sub mnuCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCalculate.Click
        CalcDateFin()
    End Sub

    Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
        ClearCalculator()
    End Sub

    Private Sub cmbIn_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbIn.SelectedValueChanged
        ' SelectedIndex is -1 when the list has no selection; CalcDateFin would then match no unit
        ' and show 0.
        If cmbIn.SelectedIndex < 0 Then Exit Sub
        CalcDateFin()
    End Sub

    Private Sub frmDateFinCalc_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' set focus
        dtpFrom.Focus()
    End Sub

    Private Sub txtIntPercent_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIntPercent.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub txtSum_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSum.GotFocus
        EnableSIP(sipObj)
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        ShowHelp(Me.Text, "")
    End Sub

End Class
