Partial Public Class frmCategories
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblCategories As System.Windows.Forms.Label
    Friend WithEvents lstCategories As System.Windows.Forms.ListView
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblCategories = New System.Windows.Forms.Label
        Me.lstCategories = New System.Windows.Forms.ListView
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lblCategories
        '
        Me.lblCategories.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblCategories.Location = New System.Drawing.Point(8, 0)
        Me.lblCategories.Size = New System.Drawing.Size(224, 20)
        Me.lblCategories.Text = "Categories:"
        '
        'lstCategories
        '
        Me.lstCategories.CheckBoxes = True
        Me.lstCategories.FullRowSelect = True
        Me.lstCategories.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstCategories.Location = New System.Drawing.Point(4, 20)
        Me.lstCategories.Size = New System.Drawing.Size(232, 248)
        Me.lstCategories.View = System.Windows.Forms.View.Details
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
        '
        'mnuAdd
        '
        Me.mnuAdd.Text = "New"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmCategories
        '
        Me.ClientSize = New System.Drawing.Size(240, 283)
        Me.Controls.Add(Me.lstCategories)
        Me.Controls.Add(Me.lblCategories)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Categories"

    End Sub

End Class
