Partial Class frmExportData
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents cbExportContacts As System.Windows.Forms.CheckBox
    Friend WithEvents cbContactLinks As System.Windows.Forms.CheckBox
    Friend WithEvents cbAppLinks As System.Windows.Forms.CheckBox
    Friend WithEvents cbExportApps As System.Windows.Forms.CheckBox
    Friend WithEvents cbTaskLinks As System.Windows.Forms.CheckBox
    Friend WithEvents cbExportTasks As System.Windows.Forms.CheckBox
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents pBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents saveDlg As System.Windows.Forms.SaveFileDialog
    Friend WithEvents openDlg As System.Windows.Forms.OpenFileDialog

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cbExportContacts = New System.Windows.Forms.CheckBox
        Me.cbContactLinks = New System.Windows.Forms.CheckBox
        Me.cbAppLinks = New System.Windows.Forms.CheckBox
        Me.cbExportApps = New System.Windows.Forms.CheckBox
        Me.cbTaskLinks = New System.Windows.Forms.CheckBox
        Me.cbExportTasks = New System.Windows.Forms.CheckBox
        Me.btnExport = New System.Windows.Forms.Button
        Me.pBar = New System.Windows.Forms.ProgressBar
        Me.lblMessage = New System.Windows.Forms.Label
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.saveDlg = New System.Windows.Forms.SaveFileDialog
        Me.openDlg = New System.Windows.Forms.OpenFileDialog
        '
        'cbExportContacts
        '
        Me.cbExportContacts.Checked = True
        Me.cbExportContacts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbExportContacts.Location = New System.Drawing.Point(20, 16)
        Me.cbExportContacts.Size = New System.Drawing.Size(132, 20)
        Me.cbExportContacts.Text = "Contacts"
        '
        'cbContactLinks
        '
        Me.cbContactLinks.Checked = True
        Me.cbContactLinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbContactLinks.Location = New System.Drawing.Point(36, 40)
        Me.cbContactLinks.Size = New System.Drawing.Size(132, 20)
        Me.cbContactLinks.Text = "along with Links"
        '
        'cbAppLinks
        '
        Me.cbAppLinks.Checked = True
        Me.cbAppLinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbAppLinks.Location = New System.Drawing.Point(36, 92)
        Me.cbAppLinks.Size = New System.Drawing.Size(132, 20)
        Me.cbAppLinks.Text = "along with Links"
        '
        'cbExportApps
        '
        Me.cbExportApps.Checked = True
        Me.cbExportApps.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbExportApps.Location = New System.Drawing.Point(20, 68)
        Me.cbExportApps.Size = New System.Drawing.Size(132, 20)
        Me.cbExportApps.Text = "Appointments"
        '
        'cbTaskLinks
        '
        Me.cbTaskLinks.Checked = True
        Me.cbTaskLinks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbTaskLinks.Location = New System.Drawing.Point(36, 144)
        Me.cbTaskLinks.Size = New System.Drawing.Size(132, 20)
        Me.cbTaskLinks.Text = "along with Links"
        '
        'cbExportTasks
        '
        Me.cbExportTasks.Checked = True
        Me.cbExportTasks.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbExportTasks.Location = New System.Drawing.Point(20, 120)
        Me.cbExportTasks.Size = New System.Drawing.Size(132, 20)
        Me.cbExportTasks.Text = "Tasks"
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(156, 12)
        Me.btnExport.Size = New System.Drawing.Size(80, 24)
        Me.btnExport.Text = "Export"
        '
        'pBar
        '
        Me.pBar.Location = New System.Drawing.Point(4, 204)
        Me.pBar.Size = New System.Drawing.Size(232, 20)
        Me.pBar.Visible = False
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(4, 180)
        Me.lblMessage.Size = New System.Drawing.Size(232, 20)
        Me.lblMessage.Visible = False
        '
        'saveDlg
        '
        Me.saveDlg.FileName = "SmartyBackup.xml"
        Me.saveDlg.Filter = "XML files|*.xml"
        Me.saveDlg.InitialDirectory = "\My Documents\SolviRa"
        '
        'openDlg
        '
        Me.openDlg.FileName = "SmartyBackup.xml"
        Me.openDlg.Filter = "XML files|*.xml"
        Me.openDlg.InitialDirectory = "\My Documents\SolviRa"
        '
        'frmExportData
        '
        Me.BackColor = System.Drawing.Color.MistyRose
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.pBar)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.cbTaskLinks)
        Me.Controls.Add(Me.cbExportTasks)
        Me.Controls.Add(Me.cbAppLinks)
        Me.Controls.Add(Me.cbExportApps)
        Me.Controls.Add(Me.cbContactLinks)
        Me.Controls.Add(Me.cbExportContacts)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Export/Import"
    End Sub

End Class
