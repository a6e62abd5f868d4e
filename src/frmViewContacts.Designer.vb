Imports Microsoft.WindowsCE.Forms

Partial Public Class frmViewContacts
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListRemove As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents lstList As System.Windows.Forms.ListView
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents txtNote As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstList = New System.Windows.Forms.ListView
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListView = New System.Windows.Forms.MenuItem
        Me.mnuListAdd = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListRemove = New System.Windows.Forms.MenuItem
        Me.lblNote = New System.Windows.Forms.Label
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuRemove = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstList
        '
        Me.lstList.ContextMenu = Me.menuList
        Me.lstList.Location = New System.Drawing.Point(4, 4)
        Me.lstList.Size = New System.Drawing.Size(232, 144)
        Me.lstList.View = System.Windows.Forms.View.Details
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListView)
        Me.menuList.MenuItems.Add(Me.mnuListAdd)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListRemove)
        '
        'mnuListView
        '
        Me.mnuListView.Text = "View"
        '
        'mnuListAdd
        '
        Me.mnuListAdd.Text = "Add"
        '
        'mnuListNew
        '
        Me.mnuListNew.Text = "New"
        '
        'mnuListRemove
        '
        Me.mnuListRemove.Text = "Delete"
        '
        'lblNote
        '
        Me.lblNote.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblNote.Location = New System.Drawing.Point(8, 148)
        Me.lblNote.Size = New System.Drawing.Size(44, 16)
        Me.lblNote.Text = "Note:"
        '
        'txtNote
        '
        Me.txtNote.ContextMenu = Me.menuList
        Me.txtNote.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtNote.Location = New System.Drawing.Point(4, 164)
        Me.txtNote.MaxLength = 50
        Me.txtNote.Multiline = True
        Me.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNote.Size = New System.Drawing.Size(232, 100)
        Me.txtNote.Text = ""
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuView)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
        Me.menuMain.MenuItems.Add(Me.mnuNew)
        Me.menuMain.MenuItems.Add(Me.mnuRemove)
        '
        'mnuView
        '
        Me.mnuView.Text = "View"
        '
        'mnuAdd
        '
        Me.mnuAdd.Text = "Add"
        '
        'mnuNew
        '
        Me.mnuNew.Text = "New"
        '
        'mnuRemove
        '
        Me.mnuRemove.Text = "Delete"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewContacts
        '
        Me.Controls.Add(Me.txtNote)
        Me.Controls.Add(Me.lblNote)
        Me.Controls.Add(Me.lstList)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = " Contacts"

    End Sub

End Class
