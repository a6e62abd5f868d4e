Partial Class frmViewTasks
	Inherits System.Windows.Forms.Form

	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		MyBase.Dispose(Disposing)
	End Sub

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblRole As System.Windows.Forms.Label
    Friend WithEvents cmbRole As System.Windows.Forms.ComboBox
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLinks As System.Windows.Forms.MenuItem
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents lstListAppoints As System.Windows.Forms.ListView
    Friend WithEvents mnuContacts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalls As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDocs As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListContacts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListCalls As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListDocs As System.Windows.Forms.MenuItem
    Friend WithEvents _lblCalls As System.Windows.Forms.Label
    Friend WithEvents _lblDocs As System.Windows.Forms.Label
    Friend WithEvents _lblNotes As System.Windows.Forms.Label
    Friend WithEvents _lblContacts As System.Windows.Forms.Label
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblStatus = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListView = New System.Windows.Forms.MenuItem
        Me.mnuListAdd = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListRemove = New System.Windows.Forms.MenuItem
        Me.mnuListContacts = New System.Windows.Forms.MenuItem
        Me.mnuListCalls = New System.Windows.Forms.MenuItem
        Me.mnuListNotes = New System.Windows.Forms.MenuItem
        Me.mnuListDocs = New System.Windows.Forms.MenuItem
        Me.lblRole = New System.Windows.Forms.Label
        Me.cmbRole = New System.Windows.Forms.ComboBox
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
        Me.txtSubject = New System.Windows.Forms.TextBox
        Me.lstListAppoints = New System.Windows.Forms.ListView
        Me._lblCalls = New System.Windows.Forms.Label
        Me._lblDocs = New System.Windows.Forms.Label
        Me._lblNotes = New System.Windows.Forms.Label
        Me._lblContacts = New System.Windows.Forms.Label
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblStatus.Location = New System.Drawing.Point(132, 180)
        Me.lblStatus.Text = "Status:"
        Me.cmbStatus.ContextMenu = Me.menuList
        Me.cmbStatus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbStatus.Location = New System.Drawing.Point(132, 200)
        Me.cmbStatus.Size = New System.Drawing.Size(100, 24)
        Me.menuList.MenuItems.Add(Me.mnuListView)
        Me.menuList.MenuItems.Add(Me.mnuListAdd)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListRemove)
        Me.menuList.MenuItems.Add(Me.mnuListContacts)
        Me.menuList.MenuItems.Add(Me.mnuListCalls)
        Me.menuList.MenuItems.Add(Me.mnuListNotes)
        Me.menuList.MenuItems.Add(Me.mnuListDocs)
        Me.mnuListView.Text = "View"
        Me.mnuListAdd.Text = "Add"
        Me.mnuListNew.Text = "New"
        Me.mnuListRemove.Text = "Close/Remove"
        Me.mnuListContacts.Text = "Contacts"
        Me.mnuListCalls.Text = "Calls"
        Me.mnuListNotes.Text = "Notes"
        Me.mnuListDocs.Text = "Documents"
        Me.lblRole.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblRole.Location = New System.Drawing.Point(8, 180)
        Me.lblRole.Size = New System.Drawing.Size(124, 20)
        Me.lblRole.Text = "Role:"
        Me.cmbRole.ContextMenu = Me.menuList
        Me.cmbRole.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbRole.Location = New System.Drawing.Point(8, 200)
        Me.cmbRole.Size = New System.Drawing.Size(124, 24)
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuView)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
        Me.menuMain.MenuItems.Add(Me.mnuNew)
        Me.menuMain.MenuItems.Add(Me.mnuRemove)
        Me.menuMain.MenuItems.Add(Me.mnuLinks)
        Me.mnuView.Text = "View"
        Me.mnuAdd.Text = "Add"
        Me.mnuNew.Text = "New"
        Me.mnuRemove.Text = "Remove"
        Me.mnuLinks.MenuItems.Add(Me.mnuContacts)
        Me.mnuLinks.MenuItems.Add(Me.mnuCalls)
        Me.mnuLinks.MenuItems.Add(Me.mnuNotes)
        Me.mnuLinks.MenuItems.Add(Me.mnuDocs)
        Me.mnuLinks.Text = "Links"
        Me.mnuContacts.Text = "Contacts"
        Me.mnuCalls.Text = "Calls"
        Me.mnuNotes.Text = "Notes"
        Me.mnuDocs.Text = "Documents"
        Me.txtSubject.ContextMenu = Me.menuList
        Me.txtSubject.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSubject.Location = New System.Drawing.Point(8, 124)
        Me.txtSubject.Multiline = True
        Me.txtSubject.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSubject.Size = New System.Drawing.Size(224, 52)
        Me.txtSubject.Text = ""
        Me.lstListAppoints.ContextMenu = Me.menuList
        Me.lstListAppoints.Location = New System.Drawing.Point(8, 4)
        Me.lstListAppoints.Size = New System.Drawing.Size(224, 116)
        Me.lstListAppoints.View = System.Windows.Forms.View.Details
        Me._lblCalls.ContextMenu = Me.menuList
        Me._lblCalls.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblCalls.Location = New System.Drawing.Point(12, 244)
        Me._lblCalls.Size = New System.Drawing.Size(108, 20)
        Me._lblCalls.Text = "Calls"
        Me._lblDocs.ContextMenu = Me.menuList
        Me._lblDocs.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblDocs.Location = New System.Drawing.Point(128, 244)
        Me._lblDocs.Size = New System.Drawing.Size(108, 20)
        Me._lblDocs.Text = "Documents"
        Me._lblNotes.ContextMenu = Me.menuList
        Me._lblNotes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblNotes.Location = New System.Drawing.Point(128, 224)
        Me._lblNotes.Size = New System.Drawing.Size(108, 20)
        Me._lblNotes.Text = "Notes"
        Me._lblContacts.ContextMenu = Me.menuList
        Me._lblContacts.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblContacts.Location = New System.Drawing.Point(12, 224)
        Me._lblContacts.Size = New System.Drawing.Size(108, 20)
        Me._lblContacts.Text = "Contacts"
        Me.mnuHelp.Text = "?"
        Me.Controls.Add(Me._lblCalls)
        Me.Controls.Add(Me._lblDocs)
        Me.Controls.Add(Me._lblNotes)
        Me.Controls.Add(Me._lblContacts)
        Me.Controls.Add(Me.cmbStatus)
        Me.Controls.Add(Me.lblRole)
        Me.Controls.Add(Me.cmbRole)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.lstListAppoints)
        Me.Controls.Add(Me.lblStatus)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = " Tasks"

    End Sub
End Class
