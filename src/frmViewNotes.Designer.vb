Partial Class frmViewNotes

#Region " Windows Form Designer generated code "

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtNote As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lstListNotes As System.Windows.Forms.ListView
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListViewDoc As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtNote = New System.Windows.Forms.TextBox
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListViewDoc = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListRemove = New System.Windows.Forms.MenuItem
        Me.txtSubject = New System.Windows.Forms.TextBox
        Me.lstListNotes = New System.Windows.Forms.ListView
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuDelete = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'txtNote
        '
        Me.txtNote.ContextMenu = Me.menuList
        Me.txtNote.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtNote.Location = New System.Drawing.Point(8, 140)
        Me.txtNote.MaxLength = 30000
        Me.txtNote.Multiline = True
        Me.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNote.Size = New System.Drawing.Size(225, 124)
        Me.txtNote.Text = ""
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListViewDoc)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListRemove)
        '
        'mnuListViewDoc
        '
        Me.mnuListViewDoc.Text = "Open Notes..."
        '
        'mnuListNew
        '
        Me.mnuListNew.Text = "New"
        '
        'mnuListRemove
        '
        Me.mnuListRemove.Text = "Delete"
        '
        'txtSubject
        '
        Me.txtSubject.ContextMenu = Me.menuList
        Me.txtSubject.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSubject.Location = New System.Drawing.Point(8, 116)
        Me.txtSubject.MaxLength = 50
        Me.txtSubject.Size = New System.Drawing.Size(200, 22)
        Me.txtSubject.Text = ""
        '
        'lstListNotes
        '
        Me.lstListNotes.ContextMenu = Me.menuList
        Me.lstListNotes.Location = New System.Drawing.Point(8, 4)
        Me.lstListNotes.Size = New System.Drawing.Size(225, 108)
        Me.lstListNotes.View = System.Windows.Forms.View.Details
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuNew)
        Me.menuMain.MenuItems.Add(Me.mnuDelete)
        '
        'mnuNew
        '
        Me.mnuNew.Text = "New"
        '
        'mnuDelete
        '
        Me.mnuDelete.Text = "Delete"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewNotes
        '
        Me.Controls.Add(Me.txtNote)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.lstListNotes)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = " Notes"

    End Sub

#End Region

End Class
