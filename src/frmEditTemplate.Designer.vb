Partial Class frmEditTemplate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmbTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents lstProfile As System.Windows.Forms.ListView
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuTemplate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeature As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTemplateAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTemplateDel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureDel As System.Windows.Forms.MenuItem
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListFeatureEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListFeatureNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListFeatureDel As System.Windows.Forms.MenuItem
    Friend WithEvents menuCmb As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCmbTemplateAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCmbTemplateDel As System.Windows.Forms.MenuItem
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmbTemplate = New System.Windows.Forms.ComboBox
        Me.menuCmb = New System.Windows.Forms.ContextMenu
        Me.mnuCmbTemplateAdd = New System.Windows.Forms.MenuItem
        Me.mnuCmbTemplateDel = New System.Windows.Forms.MenuItem
        Me.lblTemplate = New System.Windows.Forms.Label
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblName = New System.Windows.Forms.Label
        Me.lstProfile = New System.Windows.Forms.ListView
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListFeatureEdit = New System.Windows.Forms.MenuItem
        Me.mnuListFeatureNew = New System.Windows.Forms.MenuItem
        Me.mnuListFeatureDel = New System.Windows.Forms.MenuItem
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuTemplate = New System.Windows.Forms.MenuItem
        Me.mnuTemplateAdd = New System.Windows.Forms.MenuItem
        Me.mnuTemplateDel = New System.Windows.Forms.MenuItem
        Me.mnuFeature = New System.Windows.Forms.MenuItem
        Me.mnuFeatureEdit = New System.Windows.Forms.MenuItem
        Me.mnuFeatureAdd = New System.Windows.Forms.MenuItem
        Me.mnuFeatureDel = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'cmbTemplate
        '
        Me.cmbTemplate.ContextMenu = Me.menuCmb
        Me.cmbTemplate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbTemplate.Location = New System.Drawing.Point(60, 4)
        Me.cmbTemplate.Size = New System.Drawing.Size(172, 24)
        '
        'menuCmb
        '
        Me.menuCmb.MenuItems.Add(Me.mnuCmbTemplateAdd)
        Me.menuCmb.MenuItems.Add(Me.mnuCmbTemplateDel)
        '
        'mnuCmbTemplateAdd
        '
        Me.mnuCmbTemplateAdd.Text = "New Template"
        '
        'mnuCmbTemplateDel
        '
        Me.mnuCmbTemplateDel.Text = "Remove Template"
        '
        'lblTemplate
        '
        Me.lblTemplate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblTemplate.Location = New System.Drawing.Point(0, 8)
        Me.lblTemplate.Size = New System.Drawing.Size(64, 20)
        Me.lblTemplate.Text = "Template:"
        '
        'txtDesc
        '
        Me.txtDesc.ContextMenu = Me.menuCmb
        Me.txtDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDesc.Location = New System.Drawing.Point(84, 64)
        Me.txtDesc.MaxLength = 50
        Me.txtDesc.Size = New System.Drawing.Size(144, 22)
        Me.txtDesc.Text = ""
        '
        'lblDesc
        '
        Me.lblDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDesc.Location = New System.Drawing.Point(8, 68)
        Me.lblDesc.Size = New System.Drawing.Size(76, 20)
        Me.lblDesc.Text = "Description:"
        '
        'txtName
        '
        Me.txtName.ContextMenu = Me.menuCmb
        Me.txtName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtName.Location = New System.Drawing.Point(84, 36)
        Me.txtName.MaxLength = 50
        Me.txtName.Size = New System.Drawing.Size(144, 22)
        Me.txtName.Text = ""
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblName.Location = New System.Drawing.Point(8, 40)
        Me.lblName.Size = New System.Drawing.Size(64, 20)
        Me.lblName.Text = "Name:"
        '
        'lstProfile
        '
        Me.lstProfile.ContextMenu = Me.menuList
        Me.lstProfile.Location = New System.Drawing.Point(4, 100)
        Me.lstProfile.Size = New System.Drawing.Size(228, 164)
        Me.lstProfile.View = System.Windows.Forms.View.Details
        '
        'menuList
        '
        Me.menuList.MenuItems.Add(Me.mnuListFeatureEdit)
        Me.menuList.MenuItems.Add(Me.mnuListFeatureNew)
        Me.menuList.MenuItems.Add(Me.mnuListFeatureDel)
        '
        'mnuListFeatureEdit
        '
        Me.mnuListFeatureEdit.Text = "Edit Feature"
        '
        'mnuListFeatureNew
        '
        Me.mnuListFeatureNew.Text = "New Feature"
        '
        'mnuListFeatureDel
        '
        Me.mnuListFeatureDel.Text = "Remove Feature"
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuTemplate)
        Me.menuMain.MenuItems.Add(Me.mnuFeature)
        '
        'mnuTemplate
        '
        Me.mnuTemplate.MenuItems.Add(Me.mnuTemplateAdd)
        Me.mnuTemplate.MenuItems.Add(Me.mnuTemplateDel)
        Me.mnuTemplate.Text = "Template"
        '
        'mnuTemplateAdd
        '
        Me.mnuTemplateAdd.Text = "New Template"
        '
        'mnuTemplateDel
        '
        Me.mnuTemplateDel.Text = "Remove Template"
        '
        'mnuFeature
        '
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureEdit)
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureAdd)
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureDel)
        Me.mnuFeature.Text = "Feature"
        '
        'mnuFeatureEdit
        '
        Me.mnuFeatureEdit.Text = "Edit Feature"
        '
        'mnuFeatureAdd
        '
        Me.mnuFeatureAdd.Text = "New Feature"
        '
        'mnuFeatureDel
        '
        Me.mnuFeatureDel.Text = "Remove Feature"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmEditTemplate
        '
        Me.Controls.Add(Me.lstProfile)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.cmbTemplate)
        Me.Controls.Add(Me.lblTemplate)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Templates"

    End Sub
End Class
