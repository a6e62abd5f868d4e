Partial Public Class frmOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lstDetails As System.Windows.Forms.ListView
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents cbDefaultShowAll As System.Windows.Forms.CheckBox
    Friend WithEvents cbDefaultAllowEditable As System.Windows.Forms.CheckBox
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstDetails = New System.Windows.Forms.ListView
        Me.lblName = New System.Windows.Forms.Label
        Me.cbDefaultShowAll = New System.Windows.Forms.CheckBox
        Me.cbDefaultAllowEditable = New System.Windows.Forms.CheckBox
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstDetails
        '
        Me.lstDetails.FullRowSelect = True
        Me.lstDetails.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstDetails.Location = New System.Drawing.Point(4, 32)
        Me.lstDetails.Size = New System.Drawing.Size(232, 192)
        Me.lstDetails.View = System.Windows.Forms.View.Details
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblName.Location = New System.Drawing.Point(8, 0)
        Me.lblName.Size = New System.Drawing.Size(225, 32)
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cbDefaultShowAll
        '
        Me.cbDefaultShowAll.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cbDefaultShowAll.Location = New System.Drawing.Point(8, 228)
        Me.cbDefaultShowAll.Size = New System.Drawing.Size(224, 20)
        Me.cbDefaultShowAll.Text = "Default Show All"
        '
        'cbDefaultAllowEditable
        '
        Me.cbDefaultAllowEditable.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cbDefaultAllowEditable.Location = New System.Drawing.Point(8, 248)
        Me.cbDefaultAllowEditable.Size = New System.Drawing.Size(224, 20)
        Me.cbDefaultAllowEditable.Text = "Default Allow Editing"
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmOptions
        '
        Me.ClientSize = New System.Drawing.Size(240, 295)
        Me.Controls.Add(Me.cbDefaultAllowEditable)
        Me.Controls.Add(Me.cbDefaultShowAll)
        Me.Controls.Add(Me.lstDetails)
        Me.Controls.Add(Me.lblName)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Options"

    End Sub

End Class
