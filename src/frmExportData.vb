''' <summary>
''' A dialog that either exports or imports data, depending on the flag passed to its constructor;
''' the constructor also sets the title and button caption. Clicking the button asks for a file path
''' through the save or open dialog and locks the options and close box. It then passes the six
''' checkbox states, the progress bar and the label to ExportAllBimData or ImportAllBimData. The
''' form closes only when that call returns without an exception. Each "export" checkbox handler
''' keeps its matching "links" checkbox in step with it.
''' </summary>
Public Class frmExportData

    REM #############################################################################################################
    REM ## CLASS BASED CODE TO EXPORT DATA
    REM #############################################################################################################
    REM ---------------------------------------------------------------------------------------
    REM Smarty - Backup/Restore
    REM 5/4/03
    REM ###########################################################################################
    REM ## DESIGN
    REM ## Comments:    Backs up all smarty data
    REM ###########################################################################################


    Private bExport As Boolean = True
    REM -----------------------------------------------------------------------------------------

    Public Sub New(ByVal bExport As Boolean)
        MyBase.New()
        ' Me is required because the parameter shadows the field; this value replaces the field's
        ' default of True before the form is built.
        Me.bExport = bExport
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        If bExport Then
            'export data
            Me.Text = "Export Data"
            Me.btnExport.Text = "Export"
        Else
            'import data
            Me.Text = "Import Data"
            Me.btnExport.Text = "Import"
        End If
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click

        ' Stays False on cancel, a missing file or an exception, so the dialog remains open and
        ' the user can try again.
        Dim bCloseForm As Boolean = False

        'Ask where to export data to
        Dim strFilePath As String = ""
        Try
            'check where they want to save it
            If bExport Then
                If Me.saveDlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                strFilePath = saveDlg.FileName
            Else
                If Me.openDlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                strFilePath = openDlg.FileName
            End If
            If Len(strFilePath) = 0 Then Exit Sub

            'Does it exist?
            If bExport = False AndAlso IO.File.Exists(strFilePath) = False Then
                Exit Sub
            End If


            'Disable form
            Me.cbExportContacts.Enabled = False
            Me.cbContactLinks.Enabled = False
            Me.cbExportApps.Enabled = False
            Me.cbAppLinks.Enabled = False
            Me.cbExportTasks.Enabled = False
            Me.cbTaskLinks.Enabled = False
            Me.btnExport.Enabled = False
            ' Hiding the control box stops the user closing the form while the long call below is
            ' running.
            Me.ControlBox = False
            ' The bar and label are passed to the routine below for progress reporting; nothing
            ' here hides them again.
            Me.pBar.Visible = True
            Me.lblMessage.Visible = True
            'Export the file
            If bExport Then
                ExportAllBimData(strFilePath, cbExportContacts.Checked, cbContactLinks.Checked, cbExportApps.Checked, cbAppLinks.Checked, _
                            cbExportTasks.Checked, cbTaskLinks.Checked, pBar, lblMessage)
            Else
                ImportAllBimData(strFilePath, cbExportContacts.Checked, cbContactLinks.Checked, cbExportApps.Checked, cbAppLinks.Checked, _
                            cbExportTasks.Checked, cbTaskLinks.Checked, pBar, lblMessage)
            End If
            bCloseForm = True
        Catch oExcept As Exception
            MsgBox("Error while exporting data: " + oExcept.Message)
        End Try

        ' Runs after both success and a caught exception, restoring the controls that were
        ' disabled above.
        Me.cbExportContacts.Enabled = True
        Me.cbContactLinks.Enabled = True
        Me.cbExportApps.Enabled = True
        Me.cbAppLinks.Enabled = True
        Me.cbExportTasks.Enabled = True
        Me.cbTaskLinks.Enabled = True
        Me.btnExport.Enabled = True
        Me.ControlBox = True
        If bCloseForm Then Me.Close()

    End Sub


    Private Sub cbExportContacts_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExportContacts.CheckStateChanged
        ' Unchecking the parent clears and disables its links box; checking the parent enables the
        ' links box and checks it again, even if the user had unchecked it before.
        If cbExportContacts.Checked = False Then
            cbContactLinks.Checked = False
            cbContactLinks.Enabled = False
        Else
            cbContactLinks.Enabled = True
            cbContactLinks.Checked = True
        End If
    End Sub

    Private Sub cbExportApps_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExportApps.CheckStateChanged
        ' Same pairing as the contacts handler, applied to the apps links box.
        If cbExportApps.Checked = False Then
            cbAppLinks.Checked = False
            cbAppLinks.Enabled = False
        Else
            cbAppLinks.Enabled = True
            cbAppLinks.Checked = True
        End If
    End Sub

    Private Sub cbExportTasks_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbExportTasks.CheckStateChanged
        ' Same pairing as the contacts handler, applied to the tasks links box.
        If cbExportTasks.Checked = False Then
            cbTaskLinks.Checked = False
            cbTaskLinks.Enabled = False
        Else
            cbTaskLinks.Enabled = True
            cbTaskLinks.Checked = True
        End If
    End Sub
End Class 'frmExportData
