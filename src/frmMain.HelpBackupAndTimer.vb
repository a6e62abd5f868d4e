Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    REM #############################################################################################################
    REM ## CODE THAT MANIPULATES THE FORM ITSELF (NOT ITS CONTROLS)
    REM #############################################################################################################

#Region "FORM"
    REM =========================================================================================================

    REM Global variable to store the current selected date
    'Determines if the day has changed since the app was loaded
    'flags used to control when a control is populated

#End Region 'FORM

#Region "MENUS"
    REM =========================================================================================================

    Private Sub mnuHelp2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp2.Click
        ' The help topic is the tab index plus one, so the first tab asks for topic 1.
        ShowHelp(Me.Text, tabPane.SelectedIndex + 1)
    End Sub 'mnuHelp2_Click

    Private Sub mnuHelp4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelp4.Click
        ShowHelp(Me.Text, tabPane.SelectedIndex + 1)
    End Sub 'mnuHelp4_Click

    Private Sub mnuExportBIMData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExportBIMData.Click
        Try
            'Create BackupsForm
            Dim backupForm As New frmExportData(True)
            backupForm.ShowDialog()
            backupForm.Dispose()
            ' Brings the main form back to the front once the modal dialog has closed.
            Me.BringToFront()
        Catch oExcept As Exception
            MsgBox("Error exporting data: " + oExcept.Message)
        End Try

    End Sub 'Export Backup

    Private Sub mnuImportBIMData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuImportBIMData.Click
        Try
            'Create Import Form
            Dim backupForm As New frmExportData(False)
            backupForm.ShowDialog()
            backupForm.Dispose()
            Me.BringToFront()
            'Trick the conrols into loading information, or else they will not show any
            'This will update the database.
            'Sender command is used to check if its a forced refresh or not.
            mnuRefresh1_Click(sender, e)
            ' Clearing these flags marks panes 1 and 2 as not shown, so they are filled again the
            ' next time they are shown.
            bShownPane(1) = False
            bShownPane(2) = False
        Catch oExcept As Exception
            MsgBox("Error importing data: " + oExcept.Message)
        End Try

    End Sub 'Import Backup

    Private Sub tmrHour_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrHour.Tick
        ' DateValue drops the time, so this fires only once the calendar day differs from the
        ' recorded one, not every hour.
        If DateValue(Now) <> DateValue(dtLastChangedPickedDate) Then
            ' The rollover only happens if the user has not picked another day, meaning both
            ' stored dates still equal the recorded day.
            If dtMyPickedDate = dtMyPickedDate2 Then
                If dtMyPickedDate = DateValue(dtLastChangedPickedDate) Then
                    'Day has change, and user hasn't changed the picked day, update the day.
                    Select Case tabPane.SelectedIndex
                        Case 0
                            dtMyPickedDate = DateValue(Now)
                            dtMyPickedDate2 = dtMyPickedDate
                            ' Recording Now means later ticks on the same day find no change and
                            ' do nothing.
                            dtLastChangedPickedDate = Now
                        Case 1
                            m_picker2.Value = DateValue(Now)
                        Case 2
                            m_picker3.Value = DateValue(Now)
                    End Select
                End If
            End If

        End If
    End Sub

#End Region 'MENUS

End Class 'frmMain
