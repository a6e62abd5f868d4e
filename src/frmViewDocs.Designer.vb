Partial Class frmViewDocs
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemove As System.Windows.Forms.MenuItem
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListRemove As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListView As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents lstDocs As System.Windows.Forms.ListView
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lstDocs = New System.Windows.Forms.ListView
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListView = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListRemove = New System.Windows.Forms.MenuItem
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuAdd = New System.Windows.Forms.MenuItem
        Me.mnuRemove = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lstDocs
        '
        Me.lstDocs.ContextMenu = Me.menuList
        Me.lstDocs.Location = New System.Drawing.Point(4, 8)
        Me.lstDocs.Size = New System.Drawing.Size(232, 148)
        Me.lstDocs.View = System.Windows.Forms.View.Details
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListView)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListRemove)
        '
        'mnuListView
        '
        Me.mnuListView.Text = "View"
        '
        'mnuListNew
        '
        Me.mnuListNew.Text = "Add"
        '
        'mnuListRemove
        '
        Me.mnuListRemove.Text = "Delete"
        '
        'btnBrowse
        '
        Me.btnBrowse.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnBrowse.Location = New System.Drawing.Point(4, 160)
        Me.btnBrowse.Size = New System.Drawing.Size(76, 24)
        Me.btnBrowse.Text = "Chg URL"
        '
        'txtURL
        '
        Me.txtURL.ContextMenu = Me.menuList
        Me.txtURL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtURL.Location = New System.Drawing.Point(80, 160)
        Me.txtURL.MaxLength = 100
        Me.txtURL.Size = New System.Drawing.Size(156, 22)
        Me.txtURL.Text = ""
        '
        'lblDesc
        '
        Me.lblDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDesc.Location = New System.Drawing.Point(8, 188)
        Me.lblDesc.Size = New System.Drawing.Size(72, 20)
        Me.lblDesc.Text = "Description"
        '
        'txtDesc
        '
        Me.txtDesc.ContextMenu = Me.menuList
        Me.txtDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDesc.Location = New System.Drawing.Point(80, 184)
        Me.txtDesc.MaxLength = 50
        Me.txtDesc.Size = New System.Drawing.Size(156, 22)
        Me.txtDesc.Text = ""
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuView)
        Me.menuMain.MenuItems.Add(Me.mnuAdd)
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
        'mnuRemove
        '
        Me.mnuRemove.Text = "Delete"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmViewDocs
        '
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtURL)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.lstDocs)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = " Documents"

    End Sub
#End Region

End Class
