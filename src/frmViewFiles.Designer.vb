Partial Public Class frmViewFiles
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents lstFiles As System.Windows.Forms.ListView
    Friend WithEvents cmbPath As System.Windows.Forms.ComboBox
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents btnUpOneLevel As System.Windows.Forms.Button
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblPath = New System.Windows.Forms.Label
        Me.cmbPath = New System.Windows.Forms.ComboBox
        Me.btnUpOneLevel = New System.Windows.Forms.Button
        Me.lstFiles = New System.Windows.Forms.ListView
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuRefresh = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lblPath
        '
        Me.lblPath.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblPath.Location = New System.Drawing.Point(4, 8)
        Me.lblPath.Size = New System.Drawing.Size(36, 20)
        Me.lblPath.Text = "Path:"
        '
        'cmbPath
        '
        Me.cmbPath.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbPath.Location = New System.Drawing.Point(36, 4)
        Me.cmbPath.Size = New System.Drawing.Size(172, 24)
        '
        'btnUpOneLevel
        '
        Me.btnUpOneLevel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnUpOneLevel.Location = New System.Drawing.Point(208, 4)
        Me.btnUpOneLevel.Size = New System.Drawing.Size(32, 22)
        Me.btnUpOneLevel.Text = "Up"
        '
        'lstFiles
        '
        Me.lstFiles.Location = New System.Drawing.Point(4, 32)
        Me.lstFiles.Size = New System.Drawing.Size(232, 240)
        Me.lstFiles.View = System.Windows.Forms.View.Details
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuRefresh)
        '
        'mnuRefresh
        '
        Me.mnuRefresh.Text = "Refresh"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewFiles
        '
        Me.ClientSize = New System.Drawing.Size(240, 283)
        Me.Controls.Add(Me.lstFiles)
        Me.Controls.Add(Me.btnUpOneLevel)
        Me.Controls.Add(Me.cmbPath)
        Me.Controls.Add(Me.lblPath)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "View Files"

    End Sub

End Class
