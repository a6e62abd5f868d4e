Partial Class frmChooseTasks
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstContacts = New System.Windows.Forms.ListView
        Me.btnFilter = New System.Windows.Forms.Button
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.lblFilter = New System.Windows.Forms.Label
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuStop = New System.Windows.Forms.MenuItem
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstContacts
        '
        Me.lstContacts.Location = New System.Drawing.Point(4, 28)
        Me.lstContacts.Size = New System.Drawing.Size(232, 236)
        Me.lstContacts.View = System.Windows.Forms.View.Details
        '
        'btnFilter
        '
        Me.btnFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnFilter.Location = New System.Drawing.Point(188, 4)
        Me.btnFilter.Size = New System.Drawing.Size(48, 22)
        Me.btnFilter.Text = "Filter"
        '
        'txtFilter
        '
        Me.txtFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtFilter.Location = New System.Drawing.Point(44, 4)
        Me.txtFilter.Size = New System.Drawing.Size(144, 22)
        Me.txtFilter.Text = ""
        '
        'lblFilter
        '
        Me.lblFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFilter.Location = New System.Drawing.Point(4, 8)
        Me.lblFilter.Size = New System.Drawing.Size(40, 20)
        Me.lblFilter.Text = "Filter:"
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
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmChooseTasks
        '
        Me.Controls.Add(Me.lstContacts)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.lblFilter)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Choose Task"

    End Sub
    Friend WithEvents lstContacts As System.Windows.Forms.ListView
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents lblFilter As System.Windows.Forms.Label
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
End Class
