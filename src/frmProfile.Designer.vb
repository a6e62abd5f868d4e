Imports System.ComponentModel
Imports Microsoft.WindowsCE.Forms
Imports System.XML


Partial Public Class frmProfile
    Inherits Form

#Region "Windows Form Designer generated code"

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.menuList = New System.Windows.Forms.ContextMenu()
        Me.mnuListShowAll = New System.Windows.Forms.MenuItem()
        Me.mnuListAllowEditing = New System.Windows.Forms.MenuItem()
        Me.mnuListDetails = New System.Windows.Forms.MenuItem()
        Me.mnuListSendMail = New System.Windows.Forms.MenuItem()
        Me.mnuListStockExchange = New System.Windows.Forms.MenuItem()
        Me.mnuListLinks = New System.Windows.Forms.MenuItem()
        Me.mnuListAppoints = New System.Windows.Forms.MenuItem()
        Me.mnuListTasks = New System.Windows.Forms.MenuItem()
        Me.mnuListContacts = New System.Windows.Forms.MenuItem()
        Me.mnuListNotes = New System.Windows.Forms.MenuItem()
        Me.mnuListDocs = New System.Windows.Forms.MenuItem()
        Me.mnuListCalls = New System.Windows.Forms.MenuItem()
        Me.mnuListEmployees = New System.Windows.Forms.MenuItem()
        Me.menuMain = New System.Windows.Forms.MainMenu()
        Me.mnuView = New System.Windows.Forms.MenuItem()
        Me.mnuShowAll = New System.Windows.Forms.MenuItem()
        Me.mnuAllowEditing = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.mnuViewDetails = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.mnuStockExchange = New System.Windows.Forms.MenuItem()
        Me.mnuSendMail = New System.Windows.Forms.MenuItem()
        Me.mnuLinks = New System.Windows.Forms.MenuItem()
        Me.mnuAppoints = New System.Windows.Forms.MenuItem()
        Me.mnuTasks = New System.Windows.Forms.MenuItem()
        Me.mnuContacts = New System.Windows.Forms.MenuItem()
        Me.mnuNotes = New System.Windows.Forms.MenuItem()
        Me.mnuDocs = New System.Windows.Forms.MenuItem()
        Me.mnuCalls = New System.Windows.Forms.MenuItem()
        Me.MenuItem10 = New System.Windows.Forms.MenuItem()
        Me.mnuEmployees = New System.Windows.Forms.MenuItem()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuDelete = New System.Windows.Forms.MenuItem()
        Me.tabPane = New System.Windows.Forms.TabControl()
        Me.tabDetails = New System.Windows.Forms.TabPage()
        Me.txtDetails = New System.Windows.Forms.TextBox()
        Me._lblTasks = New System.Windows.Forms.Label()
        Me._lblAppoints = New System.Windows.Forms.Label()
        Me._lblCalls = New System.Windows.Forms.Label()
        Me._lblDocs = New System.Windows.Forms.Label()
        Me._lblNotes = New System.Windows.Forms.Label()
        Me._lblContacts = New System.Windows.Forms.Label()
        Me.btnEditGroups = New System.Windows.Forms.Button()
        Me.cmbDetails = New System.Windows.Forms.ComboBox()
        Me.lstDetails = New System.Windows.Forms.ListView()
        Me.lblName = New System.Windows.Forms.Label()
        Me.tabFeatures = New System.Windows.Forms.TabPage()
        Me.cbLink = New System.Windows.Forms.CheckBox()
        Me.cmbDetails2 = New System.Windows.Forms.ComboBox()
        Me.menuList2 = New System.Windows.Forms.ContextMenu()
        Me.mnuList2ShowAll = New System.Windows.Forms.MenuItem()
        Me.mnuList2AllowEditing = New System.Windows.Forms.MenuItem()
        Me.mnuListFollowLink = New System.Windows.Forms.MenuItem()
        Me.mnuList2Feature = New System.Windows.Forms.MenuItem()
        Me.mnuListFeatureEdit = New System.Windows.Forms.MenuItem()
        Me.mnuListFeatureNew = New System.Windows.Forms.MenuItem()
        Me.mnuListFeatureDel = New System.Windows.Forms.MenuItem()
        Me.txtDetails2 = New System.Windows.Forms.TextBox()
        Me.lblFeature = New System.Windows.Forms.Label()
        Me.lstProfile = New System.Windows.Forms.ListView()
        Me.cmbTemplate = New System.Windows.Forms.ComboBox()
        Me.menuCmb2 = New System.Windows.Forms.ContextMenu()
        Me.mnuCmbTemplateAdd = New System.Windows.Forms.MenuItem()
        Me.mnuCmbTemplateDel = New System.Windows.Forms.MenuItem()
        Me.mnuCmbTemplateEdit = New System.Windows.Forms.MenuItem()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.tabNotes = New System.Windows.Forms.TabPage()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.menuMain2 = New System.Windows.Forms.MainMenu()
        Me.mnu2View = New System.Windows.Forms.MenuItem()
        Me.mnu2ShowAll = New System.Windows.Forms.MenuItem()
        Me.mnu2AllowEditing = New System.Windows.Forms.MenuItem()
        Me.mnuFollowLink = New System.Windows.Forms.MenuItem()
        Me.mnuTemplate = New System.Windows.Forms.MenuItem()
        Me.mnuTemplateAdd = New System.Windows.Forms.MenuItem()
        Me.mnuTemplateDel = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.mnuTemplateEdit = New System.Windows.Forms.MenuItem()
        Me.mnuFeature = New System.Windows.Forms.MenuItem()
        Me.mnuFeatureEdit = New System.Windows.Forms.MenuItem()
        Me.mnuFeatureNew = New System.Windows.Forms.MenuItem()
        Me.mnuFeatureDel = New System.Windows.Forms.MenuItem()
        Me.menuMain3 = New System.Windows.Forms.MainMenu()
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnu2Help = New System.Windows.Forms.MenuItem()
        Me.mnu3Help = New System.Windows.Forms.MenuItem()
        Me.menuList.MenuItems.Add(Me.mnuListShowAll)
        Me.menuList.MenuItems.Add(Me.mnuListAllowEditing)
        Me.menuList.MenuItems.Add(Me.mnuListDetails)
        Me.menuList.MenuItems.Add(Me.mnuListSendMail)
        Me.menuList.MenuItems.Add(Me.mnuListStockExchange)
        Me.menuList.MenuItems.Add(Me.mnuListLinks)
        '
        'mnuListShowAll
        '
        Me.mnuListShowAll.Text = "Show All"
        '
        'mnuListAllowEditing
        '
        Me.mnuListAllowEditing.Text = "Allow Editing"
        '
        'mnuListDetails
        '
        Me.mnuListDetails.Text = "Full Details"
        '
        'mnuListSendMail
        '
        Me.mnuListSendMail.Text = "Send Mail"
        '
        'mnuListStockExchange
        '
        Me.mnuListStockExchange.Text = "Stock Exchange"
        '
        'mnuListLinks
        '
        Me.mnuListLinks.MenuItems.Add(Me.mnuListAppoints)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListTasks)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListContacts)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListNotes)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListDocs)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListCalls)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListEmployees)
        Me.mnuListLinks.Text = "Links"
        '
        'mnuListAppoints
        '
        Me.mnuListAppoints.Text = "Appointments"
        '
        'mnuListTasks
        '
        Me.mnuListTasks.Text = "Tasks"
        '
        'mnuListContacts
        '
        Me.mnuListContacts.Text = "Contacts"
        '
        'mnuListNotes
        '
        Me.mnuListNotes.Text = "Notes"
        '
        'mnuListDocs
        '
        Me.mnuListDocs.Text = "Documents"
        '
        'mnuListCalls
        '
        Me.mnuListCalls.Text = "Calls"
        '
        'mnuListEmployees
        '
        Me.mnuListEmployees.Text = "Employees"
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuView)
        Me.menuMain.MenuItems.Add(Me.mnuSendMail)
        Me.menuMain.MenuItems.Add(Me.mnuLinks)
        Me.menuMain.MenuItems.Add(Me.mnuOptions)
        Me.menuMain.MenuItems.Add(Me.mnuDelete)
        '
        'mnuView
        '
        Me.mnuView.MenuItems.Add(Me.mnuShowAll)
        Me.mnuView.MenuItems.Add(Me.mnuAllowEditing)
        Me.mnuView.MenuItems.Add(Me.MenuItem3)
        Me.mnuView.MenuItems.Add(Me.mnuViewDetails)
        Me.mnuView.MenuItems.Add(Me.MenuItem4)
        Me.mnuView.MenuItems.Add(Me.mnuStockExchange)
        Me.mnuView.Text = "View"
        '
        'mnuShowAll
        '
        Me.mnuShowAll.Text = "Show All"
        '
        'mnuAllowEditing
        '
        Me.mnuAllowEditing.Text = "Allow Editing"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'mnuViewDetails
        '
        Me.mnuViewDetails.Text = "Full Details"
        '
        'MenuItem4
        '
        Me.MenuItem4.Text = "-"
        '
        'mnuStockExchange
        '
        Me.mnuStockExchange.Text = "Stock Exchange"
        '
        'mnuSendMail
        '
        Me.mnuSendMail.Text = "Mail"
        '
        'mnuLinks
        '
        Me.mnuLinks.MenuItems.Add(Me.mnuAppoints)
        Me.mnuLinks.MenuItems.Add(Me.mnuTasks)
        Me.mnuLinks.MenuItems.Add(Me.mnuContacts)
        Me.mnuLinks.MenuItems.Add(Me.mnuNotes)
        Me.mnuLinks.MenuItems.Add(Me.mnuDocs)
        Me.mnuLinks.MenuItems.Add(Me.mnuCalls)
        Me.mnuLinks.MenuItems.Add(Me.MenuItem10)
        Me.mnuLinks.MenuItems.Add(Me.mnuEmployees)
        Me.mnuLinks.Text = "Links"
        '
        'mnuAppoints
        '
        Me.mnuAppoints.Text = "Appointments"
        '
        'mnuTasks
        '
        Me.mnuTasks.Text = "Tasks"
        '
        'mnuContacts
        '
        Me.mnuContacts.Text = "Contacts"
        '
        'mnuNotes
        '
        Me.mnuNotes.Text = "Notes"
        '
        'mnuDocs
        '
        Me.mnuDocs.Text = "Documents"
        '
        'mnuCalls
        '
        Me.mnuCalls.Text = "Calls"
        '
        'MenuItem10
        '
        Me.MenuItem10.Text = "-"
        '
        'mnuEmployees
        '
        Me.mnuEmployees.Text = "Employees"
        '
        'mnuOptions
        '
        Me.mnuOptions.Text = "Options"
        '
        'mnuDelete
        '
        Me.mnuDelete.Text = "Delete"
        '
        'tabPane
        '
        Me.tabPane.Controls.Add(Me.tabDetails)
        Me.tabPane.Controls.Add(Me.tabFeatures)
        Me.tabPane.Controls.Add(Me.tabNotes)
        Me.tabPane.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.tabPane.SelectedIndex = 0
        Me.tabPane.Size = New System.Drawing.Size(250, 268)
        '
        'tabDetails
        '
        Me.tabDetails.Controls.Add(Me.txtDetails)
        Me.tabDetails.Controls.Add(Me._lblTasks)
        Me.tabDetails.Controls.Add(Me._lblAppoints)
        Me.tabDetails.Controls.Add(Me._lblCalls)
        Me.tabDetails.Controls.Add(Me._lblDocs)
        Me.tabDetails.Controls.Add(Me._lblNotes)
        Me.tabDetails.Controls.Add(Me._lblContacts)
        Me.tabDetails.Controls.Add(Me.btnEditGroups)
        Me.tabDetails.Controls.Add(Me.cmbDetails)
        Me.tabDetails.Controls.Add(Me.lstDetails)
        Me.tabDetails.Controls.Add(Me.lblName)
        Me.tabDetails.Location = New System.Drawing.Point(4, 4)
        Me.tabDetails.Size = New System.Drawing.Size(242, 239)
        Me.tabDetails.Text = "Details"
        '
        'txtDetails
        '
        Me.txtDetails.ContextMenu = Me.menuList
        Me.txtDetails.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDetails.Location = New System.Drawing.Point(4, 154)
        Me.txtDetails.MaxLength = 100
        Me.txtDetails.Size = New System.Drawing.Size(204, 22)
        Me.txtDetails.Text = ""
        '
        '_lblTasks
        '
        Me._lblTasks.ContextMenu = Me.menuList
        Me._lblTasks.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblTasks.Location = New System.Drawing.Point(8, 197)
        Me._lblTasks.Size = New System.Drawing.Size(108, 20)
        Me._lblTasks.Text = "Tasks"
        '
        '_lblAppoints
        '
        Me._lblAppoints.ContextMenu = Me.menuList
        Me._lblAppoints.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblAppoints.Location = New System.Drawing.Point(8, 177)
        Me._lblAppoints.Size = New System.Drawing.Size(108, 20)
        Me._lblAppoints.Text = "Appointments"
        '
        '_lblCalls
        '
        Me._lblCalls.ContextMenu = Me.menuList
        Me._lblCalls.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblCalls.Location = New System.Drawing.Point(128, 217)
        Me._lblCalls.Size = New System.Drawing.Size(108, 20)
        Me._lblCalls.Text = "Calls"
        '
        '_lblDocs
        '
        Me._lblDocs.ContextMenu = Me.menuList
        Me._lblDocs.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblDocs.Location = New System.Drawing.Point(128, 197)
        Me._lblDocs.Size = New System.Drawing.Size(108, 20)
        Me._lblDocs.Text = "Documents"
        '
        '_lblNotes
        '
        Me._lblNotes.ContextMenu = Me.menuList
        Me._lblNotes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblNotes.Location = New System.Drawing.Point(128, 177)
        Me._lblNotes.Size = New System.Drawing.Size(108, 20)
        Me._lblNotes.Text = "Notes"
        '
        '_lblContacts
        '
        Me._lblContacts.ContextMenu = Me.menuList
        Me._lblContacts.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me._lblContacts.Location = New System.Drawing.Point(8, 217)
        Me._lblContacts.Size = New System.Drawing.Size(108, 20)
        Me._lblContacts.Text = "Contacts"
        '
        'btnEditGroups
        '
        Me.btnEditGroups.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnEditGroups.Location = New System.Drawing.Point(208, 154)
        Me.btnEditGroups.Size = New System.Drawing.Size(28, 22)
        Me.btnEditGroups.Text = "..."
        '
        'cmbDetails
        '
        Me.cmbDetails.ContextMenu = Me.menuList
        Me.cmbDetails.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbDetails.Location = New System.Drawing.Point(4, 154)
        Me.cmbDetails.Size = New System.Drawing.Size(204, 24)
        Me.cmbDetails.Visible = False
        '
        'lstDetails
        '
        Me.lstDetails.ContextMenu = Me.menuList
        Me.lstDetails.FullRowSelect = True
        Me.lstDetails.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstDetails.Location = New System.Drawing.Point(4, 45)
        Me.lstDetails.Size = New System.Drawing.Size(232, 108)
        Me.lstDetails.View = System.Windows.Forms.View.Details
        '
        'lblName
        '
        Me.lblName.ContextMenu = Me.menuList
        Me.lblName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblName.Location = New System.Drawing.Point(4, 2)
        Me.lblName.Size = New System.Drawing.Size(232, 44)
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'tabFeatures
        '
        Me.tabFeatures.Controls.Add(Me.cbLink)
        Me.tabFeatures.Controls.Add(Me.cmbDetails2)
        Me.tabFeatures.Controls.Add(Me.txtDetails2)
        Me.tabFeatures.Controls.Add(Me.lblFeature)
        Me.tabFeatures.Controls.Add(Me.lstProfile)
        Me.tabFeatures.Controls.Add(Me.cmbTemplate)
        Me.tabFeatures.Controls.Add(Me.lblTemplate)
        Me.tabFeatures.Location = New System.Drawing.Point(4, 4)
        Me.tabFeatures.Size = New System.Drawing.Size(242, 239)
        Me.tabFeatures.Text = "Features"
        '
        'cbLink
        '
        Me.cbLink.Enabled = False
        Me.cbLink.Location = New System.Drawing.Point(188, 144)
        Me.cbLink.Size = New System.Drawing.Size(48, 20)
        Me.cbLink.Text = "Link"
        '
        'cmbDetails2
        '
        Me.cmbDetails2.ContextMenu = Me.menuList2
        Me.cmbDetails2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbDetails2.Location = New System.Drawing.Point(4, 164)
        Me.cmbDetails2.Size = New System.Drawing.Size(232, 24)
        Me.cmbDetails2.Visible = False
        '
        'menuList2
        '
        Me.menuList2.MenuItems.Add(Me.mnuList2ShowAll)
        Me.menuList2.MenuItems.Add(Me.mnuList2AllowEditing)
        Me.menuList2.MenuItems.Add(Me.mnuListFollowLink)
        Me.menuList2.MenuItems.Add(Me.mnuList2Feature)
        '
        'mnuList2ShowAll
        '
        Me.mnuList2ShowAll.Text = "Show All"
        '
        'mnuList2AllowEditing
        '
        Me.mnuList2AllowEditing.Text = "Allow Editing"
        '
        'mnuListFollowLink
        '
        Me.mnuListFollowLink.Text = "Follow Link"
        '
        'mnuList2Feature
        '
        Me.mnuList2Feature.MenuItems.Add(Me.mnuListFeatureEdit)
        Me.mnuList2Feature.MenuItems.Add(Me.mnuListFeatureNew)
        Me.mnuList2Feature.MenuItems.Add(Me.mnuListFeatureDel)
        Me.mnuList2Feature.Text = "Feature"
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
        'txtDetails2
        '
        Me.txtDetails2.ContextMenu = Me.menuList2
        Me.txtDetails2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDetails2.Location = New System.Drawing.Point(4, 164)
        Me.txtDetails2.MaxLength = 30000
        Me.txtDetails2.Multiline = True
        Me.txtDetails2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails2.Size = New System.Drawing.Size(232, 72)
        Me.txtDetails2.Text = ""
        '
        'lblFeature
        '
        Me.lblFeature.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFeature.Location = New System.Drawing.Point(4, 144)
        Me.lblFeature.Size = New System.Drawing.Size(184, 20)
        '
        'lstProfile
        '
        Me.lstProfile.ContextMenu = Me.menuList2
        Me.lstProfile.Location = New System.Drawing.Point(4, 24)
        Me.lstProfile.Size = New System.Drawing.Size(232, 120)
        Me.lstProfile.View = System.Windows.Forms.View.Details
        '
        'cmbTemplate
        '
        Me.cmbTemplate.ContextMenu = Me.menuCmb2
        Me.cmbTemplate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbTemplate.Location = New System.Drawing.Point(72, 2)
        Me.cmbTemplate.Size = New System.Drawing.Size(164, 24)
        '
        'menuCmb2
        '
        Me.menuCmb2.MenuItems.Add(Me.mnuCmbTemplateAdd)
        Me.menuCmb2.MenuItems.Add(Me.mnuCmbTemplateDel)
        Me.menuCmb2.MenuItems.Add(Me.mnuCmbTemplateEdit)
        Me.mnuCmbTemplateAdd.Text = "Apply Features"
        Me.mnuCmbTemplateDel.Text = "Remove Features"
        Me.mnuCmbTemplateEdit.Text = "Templates..."
        '
        'lblTemplate
        '
        Me.lblTemplate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblTemplate.Location = New System.Drawing.Point(4, 2)
        Me.lblTemplate.Size = New System.Drawing.Size(64, 20)
        Me.lblTemplate.Text = "Template:"
        '
        'tabNotes
        '
        Me.tabNotes.Controls.Add(Me.txtNotes)
        Me.tabNotes.Location = New System.Drawing.Point(4, 4)
        Me.tabNotes.Size = New System.Drawing.Size(242, 239)
        Me.tabNotes.Text = "Notes"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(4, 4)
        Me.txtNotes.Multiline = True
        Me.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtNotes.Size = New System.Drawing.Size(232, 232)
        Me.txtNotes.Text = ""
        '
        'menuMain2
        '
        Me.menuMain2.MenuItems.Add(Me.mnu2Help)
        Me.menuMain2.MenuItems.Add(Me.mnu2View)
        Me.menuMain2.MenuItems.Add(Me.mnuFollowLink)
        Me.menuMain2.MenuItems.Add(Me.mnuTemplate)
        Me.menuMain2.MenuItems.Add(Me.mnuFeature)
        '
        'mnu2View
        '
        Me.mnu2View.MenuItems.Add(Me.mnu2ShowAll)
        Me.mnu2View.MenuItems.Add(Me.mnu2AllowEditing)
        Me.mnu2View.Text = "View"
        '
        'mnu2ShowAll
        '
        Me.mnu2ShowAll.Text = "Show All"
        '
        'mnu2AllowEditing
        '
        Me.mnu2AllowEditing.Text = "Allow Editing"
        '
        'mnuFollowLink
        '
        Me.mnuFollowLink.Text = "Follow Link"
        '
        'mnuTemplate
        '
        Me.mnuTemplate.MenuItems.Add(Me.mnuTemplateAdd)
        Me.mnuTemplate.MenuItems.Add(Me.mnuTemplateDel)
        Me.mnuTemplate.MenuItems.Add(Me.MenuItem1)
        Me.mnuTemplate.MenuItems.Add(Me.mnuTemplateEdit)
        Me.mnuTemplate.Text = "Template"
        '
        'mnuTemplateAdd
        '
        Me.mnuTemplateAdd.Text = "Apply Features"
        '
        'mnuTemplateDel
        '
        Me.mnuTemplateDel.Text = "Remove Features"
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "-"
        '
        'mnuTemplateEdit
        '
        Me.mnuTemplateEdit.Text = "Templates..."
        '
        'mnuFeature
        '
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureEdit)
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureNew)
        Me.mnuFeature.MenuItems.Add(Me.mnuFeatureDel)
        Me.mnuFeature.Text = "Feature"
        '
        'mnuFeatureEdit
        '
        Me.mnuFeatureEdit.Text = "Edit Feature"
        '
        'mnuFeatureNew
        '
        Me.mnuFeatureNew.Text = "New Feature"
        '
        'mnuFeatureDel
        '
        Me.mnuFeatureDel.Text = "Remove Feature"
        '
        'menuMain3
        '
        Me.menuMain3.MenuItems.Add(Me.mnu3Help)
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'mnu2Help
        '
        Me.mnu2Help.Text = "?"
        '
        'mnu3Help
        '
        Me.mnu3Help.Text = "?"
        '
        'frmProfile
        '
        Me.ClientSize = New System.Drawing.Size(250, 270)
        Me.ContextMenu = Me.menuList
        Me.Controls.Add(Me.tabPane)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Profile"

    End Sub


    ''' <summary>
    ''' Replaces a designer label with a clsLabel at the same spot and text, sending its clicks to
    ''' lblclick.
    ''' </summary>
    Private Sub SetupLabel(ByRef lbl1 As clsLabel, ByRef lblOrig As Label)
        Me.tabDetails.Controls.Add(lbl1)
        lblOrig.Visible = False
        With lbl1
            .Left = lblOrig.Left
            .Top = lblOrig.Top
            .Width = lblOrig.Width
            .Height = lblOrig.Height
            .Text = lblOrig.Text
            .ForeColor = Color.Blue
            .BackColor = clrEditable2
        End With
        AddHandler lbl1.labelClick, AddressOf lblclick
        ' Keep this after the copy above, because the original label is disposed here.
        Me.tabDetails.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub

#End Region

End Class
