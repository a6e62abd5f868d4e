Partial Class frmViewBirthday
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lstContacts As System.Windows.Forms.ListView
    Friend WithEvents lblFilter As System.Windows.Forms.Label

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents cmbDays As System.Windows.Forms.ComboBox
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstContacts = New System.Windows.Forms.ListView
        Me.lblFilter = New System.Windows.Forms.Label
        Me.lblDays = New System.Windows.Forms.Label
        Me.menuMain = New System.Windows.Forms.MainMenu()
        Me.mnuStop = New System.Windows.Forms.MenuItem
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.cmbDays = New System.Windows.Forms.ComboBox
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstContacts
        '
        Me.lstContacts.Location = New System.Drawing.Point(4, 28)
        Me.lstContacts.Size = New System.Drawing.Size(232, 236)
        Me.lstContacts.View = System.Windows.Forms.View.Details
        '
        'lblFilter
        '
        Me.lblFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFilter.Location = New System.Drawing.Point(8, 4)
        Me.lblFilter.Size = New System.Drawing.Size(56, 20)
        Me.lblFilter.Text = "For next"
        '
        'lblDays
        '
        Me.lblDays.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDays.Location = New System.Drawing.Point(104, 4)
        Me.lblDays.Size = New System.Drawing.Size(136, 20)
        Me.lblDays.Text = "days after "
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuStop)
        Me.menuMain.MenuItems.Add(Me.mnuRefresh)
        '
        'mnuStop
        '
        Me.mnuStop.Enabled = False
        Me.mnuStop.Text = "Stop"
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Enabled = False
        Me.mnuRefresh.Text = "Refresh"
        '
        'cmbDays
        '
        Me.cmbDays.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbDays.Items.Add("-")
        Me.cmbDays.Items.Add("0")
        Me.cmbDays.Items.Add("1")
        Me.cmbDays.Items.Add("2")
        Me.cmbDays.Items.Add("3")
        Me.cmbDays.Items.Add("4")
        Me.cmbDays.Items.Add("5")
        Me.cmbDays.Location = New System.Drawing.Point(64, 4)
        Me.cmbDays.Size = New System.Drawing.Size(36, 24)
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewBirthday
        '
        Me.ClientSize = New System.Drawing.Size(242, 270)
        Me.Controls.Add(Me.cmbDays)
        Me.Controls.Add(Me.lblDays)
        Me.Controls.Add(Me.lstContacts)
        Me.Controls.Add(Me.lblFilter)
        Me.Menu = Me.menuMain
        Me.Text = "Recent Birthdays"

    End Sub

End Class
