Partial Class frmViewAppoints
    Inherits System.Windows.Forms.Form

#Region " Controls "
    Friend WithEvents lstListAppoints As System.Windows.Forms.ListView
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents cmbRole As System.Windows.Forms.ComboBox
    Friend WithEvents lblRole As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListRemove As System.Windows.Forms.MenuItem
    Friend WithEvents lblContact As SolviRa.clsLabel
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents lblNote As SolviRa.clsLabel
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuListContacts As System.Windows.Forms.MenuItem
    Friend WithEvents lblDoc As SolviRa.clsLabel
    Friend WithEvents mnuListCalls As System.Windows.Forms.MenuItem
    Friend WithEvents lblCall As SolviRa.clsLabel
    Friend WithEvents mnuListNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListAdd As System.Windows.Forms.MenuItem
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
#End Region

    Friend WithEvents mnuLinks As System.Windows.Forms.MenuItem
    Friend WithEvents _lblContacts As System.Windows.Forms.Label
    Friend WithEvents mnuContacts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalls As System.Windows.Forms.MenuItem
    Friend WithEvents _lblCalls As System.Windows.Forms.Label
    Friend WithEvents _lblDocs As System.Windows.Forms.Label
    Friend WithEvents _lblNotes As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstListAppoints = New System.Windows.Forms.ListView
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListView = New System.Windows.Forms.MenuItem
        Me.mnuListAdd = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListRemove = New System.Windows.Forms.MenuItem
        Me.mnuListContacts = New System.Windows.Forms.MenuItem
        Me.mnuListCalls = New System.Windows.Forms.MenuItem
        Me.mnuListNotes = New System.Windows.Forms.MenuItem
        Me.mnuListDocs = New System.Windows.Forms.MenuItem
        Me.txtSubject = New System.Windows.Forms.TextBox
        Me.cmbRole = New System.Windows.Forms.ComboBox
        Me.lblRole = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuNew = New System.Windows.Forms.MenuItem
        Me.mnuRemove = New System.Windows.Forms.MenuItem
        Me.mnuLinks = New System.Windows.Forms.MenuItem
        Me.mnuContacts = New System.Windows.Forms.MenuItem
        Me.mnuCalls = New System.Windows.Forms.MenuItem
        Me.mnuNotes = New System.Windows.Forms.MenuItem
        Me.mnuDocs = New System.Windows.Forms.MenuItem
        Me._lblCalls = New System.Windows.Forms.Label
        Me._lblDocs = New System.Windows.Forms.Label
        Me._lblNotes = New System.Windows.Forms.Label
        Me._lblContacts = New System.Windows.Forms.Label
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstListAppoints
        '
        Me.lstListAppoints.ContextMenu = Me.menuList
        Me.lstListAppoints.Location = New System.Drawing.Point(8, 4)
        Me.lstListAppoints.Size = New System.Drawing.Size(224, 116)
        Me.lstListAppoints.View = System.Windows.Forms.View.Details
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListView)
        Me.menuList.MenuItems.Add(Me.mnuListAdd)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListRemove)
        Me.menuList.MenuItems.Add(Me.mnuListContacts)
        Me.menuList.MenuItems.Add(Me.mnuListCalls)
        Me.menuList.MenuItems.Add(Me.mnuListNotes)
        Me.menuList.MenuItems.Add(Me.mnuListDocs)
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
        Me.mnuListRemove.Text = "Remove"
        '
        'mnuListContacts
        '
        Me.mnuListContacts.Text = "Contacts"
        '
        'mnuListCalls
        '
        Me.mnuListCalls.Text = "Calls"
        '
        'mnuListNotes
        '
        Me.mnuListNotes.Text = "Notes"
        '
        'mnuListDocs
        '
        Me.mnuListDocs.Text = "Documents"
        '
        'txtSubject
        '
        Me.txtSubject.ContextMenu = Me.menuList
        Me.txtSubject.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSubject.Location = New System.Drawing.Point(8, 124)
        Me.txtSubject.Multiline = True
        Me.txtSubject.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSubject.Size = New System.Drawing.Size(224, 52)
        Me.txtSubject.Text = ""
        '
        'cmbRole
        '
        Me.cmbRole.ContextMenu = Me.menuList
        Me.cmbRole.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbRole.Location = New System.Drawing.Point(8, 200)
        Me.cmbRole.Size = New System.Drawing.Size(124, 24)
        '
        'lblRole
        '
        Me.lblRole.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblRole.Location = New System.Drawing.Point(8, 180)
        Me.lblRole.Size = New System.Drawing.Size(124, 20)
        Me.lblRole.Text = "Role:"
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblStatus.Location = New System.Drawing.Point(132, 180)
        Me.lblStatus.Text = "Status:"
        '
        'cmbStatus
        '
        Me.cmbStatus.ContextMenu = Me.menuList
        Me.cmbStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbStatus.Location = New System.Drawing.Point(132, 200)
        Me.cmbStatus.Size = New System.Drawing.Size(100, 24)
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuView)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
        Me.menuMain.MenuItems.Add(Me.mnuNew)
        Me.menuMain.MenuItems.Add(Me.mnuRemove)
        Me.menuMain.MenuItems.Add(Me.mnuLinks)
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
        Me.mnuRemove.Text = "Remove"
        '
        'mnuLinks
        '
        Me.mnuLinks.MenuItems.Add(Me.mnuContacts)
        Me.mnuLinks.MenuItems.Add(Me.mnuCalls)
        Me.mnuLinks.MenuItems.Add(Me.mnuNotes)
        Me.mnuLinks.MenuItems.Add(Me.mnuDocs)
        Me.mnuLinks.Text = "Links"
        '
        'mnuContacts
        '
        Me.mnuContacts.Text = "Contacts"
        '
        'mnuCalls
        '
        Me.mnuCalls.Text = "Calls"
        '
        'mnuNotes
        '
        Me.mnuNotes.Text = "Notes"
        '
        'mnuDocs
        '
        Me.mnuDocs.Text = "Documents"
        '
        '_lblCalls
        '
        Me._lblCalls.ContextMenu = Me.menuList
        Me._lblCalls.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblCalls.Location = New System.Drawing.Point(12, 244)
        Me._lblCalls.Size = New System.Drawing.Size(108, 20)
        Me._lblCalls.Text = "Calls"
        '
        '_lblDocs
        '
        Me._lblDocs.ContextMenu = Me.menuList
        Me._lblDocs.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblDocs.Location = New System.Drawing.Point(128, 244)
        Me._lblDocs.Size = New System.Drawing.Size(108, 20)
        Me._lblDocs.Text = "Documents"
        '
        '_lblNotes
        '
        Me._lblNotes.ContextMenu = Me.menuList
        Me._lblNotes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblNotes.Location = New System.Drawing.Point(128, 224)
        Me._lblNotes.Size = New System.Drawing.Size(108, 20)
        Me._lblNotes.Text = "Notes"
        '
        '_lblContacts
        '
        Me._lblContacts.ContextMenu = Me.menuList
        Me._lblContacts.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblContacts.Location = New System.Drawing.Point(12, 224)
        Me._lblContacts.Size = New System.Drawing.Size(108, 20)
        Me._lblContacts.Text = "Contacts"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewAppoints
        '
        Me.Controls.Add(Me._lblCalls)
        Me.Controls.Add(Me._lblDocs)
        Me.Controls.Add(Me._lblNotes)
        Me.Controls.Add(Me._lblContacts)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmbStatus)
        Me.Controls.Add(Me.lblRole)
        Me.Controls.Add(Me.cmbRole)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.lstListAppoints)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = " Appointments"

    End Sub

End Class
