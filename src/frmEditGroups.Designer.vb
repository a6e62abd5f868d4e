Partial Public Class frmEditGroups
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblGroups As System.Windows.Forms.Label
    Friend WithEvents lstGroups As System.Windows.Forms.ListBox
    Friend WithEvents lblGroupName As System.Windows.Forms.Label
    Friend WithEvents txtGroupName As System.Windows.Forms.TextBox
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListDelete As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblGroups = New System.Windows.Forms.Label
        Me.lstGroups = New System.Windows.Forms.ListBox
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListAdd = New System.Windows.Forms.MenuItem
        Me.mnuListDelete = New System.Windows.Forms.MenuItem
        Me.lblGroupName = New System.Windows.Forms.Label
        Me.txtGroupName = New System.Windows.Forms.TextBox
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lblGroups
        '
        Me.lblGroups.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblGroups.Location = New System.Drawing.Point(8, 0)
        Me.lblGroups.Size = New System.Drawing.Size(224, 20)
        Me.lblGroups.Text = "Groups:"
        '
        'lstGroups
        '
        Me.lstGroups.ContextMenu = Me.menuList
        Me.lstGroups.Location = New System.Drawing.Point(8, 20)
        Me.lstGroups.Size = New System.Drawing.Size(224, 132)
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListAdd)
        Me.menuList.MenuItems.Add(Me.mnuListDelete)
        '
        'mnuListAdd
        '
        Me.mnuListAdd.Text = "New Group"
        '
        'mnuListDelete
        '
        Me.mnuListDelete.Text = "Delete Group"
        '
        'lblGroupName
        '
        Me.lblGroupName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblGroupName.Location = New System.Drawing.Point(12, 156)
        Me.lblGroupName.Size = New System.Drawing.Size(88, 20)
        Me.lblGroupName.Text = "Group Name:"
        '
        'txtGroupName
        '
        Me.txtGroupName.Location = New System.Drawing.Point(8, 176)
        Me.txtGroupName.MaxLength = 50
        Me.txtGroupName.Size = New System.Drawing.Size(224, 20)
        Me.txtGroupName.Text = ""
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
        Me.menuMain.MenuItems.Add(Me.mnuDelete)
        '
        'mnuAdd
        '
        Me.mnuAdd.Text = "New"
        '
        'mnuDelete
        '
        Me.mnuDelete.Text = "Delete"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmEditGroups
        '
        Me.Controls.Add(Me.txtGroupName)
        Me.Controls.Add(Me.lblGroupName)
        Me.Controls.Add(Me.lstGroups)
        Me.Controls.Add(Me.lblGroups)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Edit Groups"

    End Sub

#End Region

End Class
