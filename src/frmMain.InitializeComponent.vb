Imports System.Threading
Imports InTheHand.PocketOutlook
Imports InTheHand.Data.Adoce
Imports Microsoft.WindowsCE.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.menuMain1 = New System.Windows.Forms.MainMenu
        Me.mnuHelp1 = New System.Windows.Forms.MenuItem
        Me.mnuView1 = New System.Windows.Forms.MenuItem
        Me.mnuNew1 = New System.Windows.Forms.MenuItem
        Me.mnuNewCompany = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.mnuNewPerson = New System.Windows.Forms.MenuItem
        Me.mnuDelete1 = New System.Windows.Forms.MenuItem
        Me.mnuLinks1 = New System.Windows.Forms.MenuItem
        Me.mnuAppoints1 = New System.Windows.Forms.MenuItem
        Me.mnuTasks1 = New System.Windows.Forms.MenuItem
        Me.mnuContacts1 = New System.Windows.Forms.MenuItem
        Me.mnuNotes1 = New System.Windows.Forms.MenuItem
        Me.mnuDocs1 = New System.Windows.Forms.MenuItem
        Me.mnuCalls1 = New System.Windows.Forms.MenuItem
        Me.mnuEmployees1 = New System.Windows.Forms.MenuItem
        Me.mnuExtras1 = New System.Windows.Forms.MenuItem
        Me.mnuRecentBirthdays1 = New System.Windows.Forms.MenuItem
        Me.mnuRecentAnniversaries1 = New System.Windows.Forms.MenuItem
        Me.mnuViewFiles1 = New System.Windows.Forms.MenuItem
        Me.mnuDateFinCalc = New System.Windows.Forms.MenuItem
        Me.mnuExportBIMData = New System.Windows.Forms.MenuItem
        Me.mnuImportBIMData = New System.Windows.Forms.MenuItem
        Me.mnuRefresh1 = New System.Windows.Forms.MenuItem
        Me.tabProfiles = New System.Windows.Forms.TabPage
        Me.treeProfiles = New System.Windows.Forms.TreeView
        Me.ilImages = New System.Windows.Forms.ImageList
        Me.btnProfileFilter = New System.Windows.Forms.Button
        Me.txtProfileFilter = New System.Windows.Forms.TextBox
        Me.lblProfileFilter = New System.Windows.Forms.Label
        Me.menuCompany = New System.Windows.Forms.ContextMenu
        Me.menuComViewDetails = New System.Windows.Forms.MenuItem
        Me.menuComViewFeatures = New System.Windows.Forms.MenuItem
        Me.menuComSortBy = New System.Windows.Forms.MenuItem
        Me.menuComSortByFirstLast = New System.Windows.Forms.MenuItem
        Me.menuComSortByLastFirst = New System.Windows.Forms.MenuItem
        Me.menuComNew = New System.Windows.Forms.MenuItem
        Me.menuComNewCompany = New System.Windows.Forms.MenuItem
        Me.menuComNewPerson = New System.Windows.Forms.MenuItem
        Me.menuComDelete = New System.Windows.Forms.MenuItem
        Me.menuComLinks = New System.Windows.Forms.MenuItem
        Me.menuComAppoints = New System.Windows.Forms.MenuItem
        Me.menuComTasks = New System.Windows.Forms.MenuItem
        Me.menuComContacts = New System.Windows.Forms.MenuItem
        Me.menuComNotes = New System.Windows.Forms.MenuItem
        Me.menuComCalls = New System.Windows.Forms.MenuItem
        Me.menuComDocs = New System.Windows.Forms.MenuItem
        Me.menuComEmployees = New System.Windows.Forms.MenuItem
        Me.menuComRefresh = New System.Windows.Forms.MenuItem
        Me.tabAppoints = New System.Windows.Forms.TabPage
        Me.cbTo2 = New System.Windows.Forms.CheckBox
        Me.cbFrom2 = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblDatePicker22 = New System.Windows.Forms.Label
        Me.lblDatePicker2 = New System.Windows.Forms.Label
        Me.txtDetails2 = New System.Windows.Forms.TextBox
        Me.menuList = New System.Windows.Forms.ContextMenu
        Me.mnuListView = New System.Windows.Forms.MenuItem
        Me.mnuListNew = New System.Windows.Forms.MenuItem
        Me.mnuListDelete = New System.Windows.Forms.MenuItem
        Me.mnuListLinks = New System.Windows.Forms.MenuItem
        Me.mnuListContacts = New System.Windows.Forms.MenuItem
        Me.mnuListCalls = New System.Windows.Forms.MenuItem
        Me.mnuListNotes = New System.Windows.Forms.MenuItem
        Me.mnuListDocs = New System.Windows.Forms.MenuItem
        Me.lstList2 = New System.Windows.Forms.ListView
        Me.btnFilter2 = New System.Windows.Forms.Button
        Me.txtFilter2 = New System.Windows.Forms.TextBox
        Me.lblFilter2 = New System.Windows.Forms.Label
        Me.tabTasks = New System.Windows.Forms.TabPage
        Me.cbTo3 = New System.Windows.Forms.CheckBox
        Me.cbFrom3 = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblDatePicker32 = New System.Windows.Forms.Label
        Me.lblDatePicker3 = New System.Windows.Forms.Label
        Me.txtDetails3 = New System.Windows.Forms.TextBox
        Me.lstList3 = New System.Windows.Forms.ListView
        Me.btnFilter3 = New System.Windows.Forms.Button
        Me.txtFilter3 = New System.Windows.Forms.TextBox
        Me.lblFilter3 = New System.Windows.Forms.Label
        Me.tabPane = New System.Windows.Forms.TabControl
        Me.tabSearch = New System.Windows.Forms.TabPage
        Me.lstSearch = New System.Windows.Forms.ListView
        Me.btnSearch = New System.Windows.Forms.Button
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.lblSearch = New System.Windows.Forms.Label
        Me.menuMain2 = New System.Windows.Forms.MainMenu
        Me.mnuHelp2 = New System.Windows.Forms.MenuItem
        Me.mnuView2 = New System.Windows.Forms.MenuItem
        Me.mnuNew2 = New System.Windows.Forms.MenuItem
        Me.mnuDelete2 = New System.Windows.Forms.MenuItem
        Me.mnuLinks2 = New System.Windows.Forms.MenuItem
        Me.mnuContacts2 = New System.Windows.Forms.MenuItem
        Me.mnuCalls2 = New System.Windows.Forms.MenuItem
        Me.mnuNotes2 = New System.Windows.Forms.MenuItem
        Me.mnuDocs2 = New System.Windows.Forms.MenuItem
        Me.mnuRefresh2 = New System.Windows.Forms.MenuItem
        Me.menuCategory = New System.Windows.Forms.ContextMenu
        Me.menuCatSortBy = New System.Windows.Forms.MenuItem
        Me.menuCatSortByCompany = New System.Windows.Forms.MenuItem
        Me.menuCatSortByFirstLast = New System.Windows.Forms.MenuItem
        Me.menuCatSortByLastFirst = New System.Windows.Forms.MenuItem
        Me.menuCatNew = New System.Windows.Forms.MenuItem
        Me.menuCatNewGroup = New System.Windows.Forms.MenuItem
        Me.menuCatNewCompany = New System.Windows.Forms.MenuItem
        Me.menuCatNewPerson = New System.Windows.Forms.MenuItem
        Me.menuCatRefresh = New System.Windows.Forms.MenuItem
        Me.menuGroup = New System.Windows.Forms.ContextMenu
        Me.menuGrpSortBy = New System.Windows.Forms.MenuItem
        Me.menuGrpSortByCompany = New System.Windows.Forms.MenuItem
        Me.menuGrpSortByFirstLast = New System.Windows.Forms.MenuItem
        Me.menuGrpSortByLastFirst = New System.Windows.Forms.MenuItem
        Me.menuGrpNew = New System.Windows.Forms.MenuItem
        Me.menuGrpNewCompany = New System.Windows.Forms.MenuItem
        Me.menuGrpNewPerson = New System.Windows.Forms.MenuItem
        Me.menuGrpRefresh = New System.Windows.Forms.MenuItem
        Me.menuPerson = New System.Windows.Forms.ContextMenu
        Me.menuPrsViewDetails = New System.Windows.Forms.MenuItem
        Me.menuPrsViewFeatures = New System.Windows.Forms.MenuItem
        Me.menuPrsDelete = New System.Windows.Forms.MenuItem
        Me.menuPrsLinks = New System.Windows.Forms.MenuItem
        Me.menuPrsAppoints = New System.Windows.Forms.MenuItem
        Me.menuPrsTasks = New System.Windows.Forms.MenuItem
        Me.menuPrsContacts = New System.Windows.Forms.MenuItem
        Me.menuPrsNotes = New System.Windows.Forms.MenuItem
        Me.menuPrsCalls = New System.Windows.Forms.MenuItem
        Me.menuPrsDocs = New System.Windows.Forms.MenuItem
        Me.menuDept = New System.Windows.Forms.ContextMenu
        Me.menuDeptSortBy = New System.Windows.Forms.MenuItem
        Me.menuDeptSortByFirstLast = New System.Windows.Forms.MenuItem
        Me.menuDeptSortByLastFirst = New System.Windows.Forms.MenuItem
        Me.menuDeptNew = New System.Windows.Forms.MenuItem
        Me.menuDeptNewPerson = New System.Windows.Forms.MenuItem
        Me.menuDeptRefresh = New System.Windows.Forms.MenuItem
        Me.menuMain4 = New System.Windows.Forms.MainMenu
        Me.mnuHelp4 = New System.Windows.Forms.MenuItem
        Me.mnuStop4 = New System.Windows.Forms.MenuItem
        Me.mnuClear4 = New System.Windows.Forms.MenuItem
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.tmrHour = New System.Windows.Forms.Timer
        Me.menuMain1.MenuItems.Add(Me.mnuHelp1)
        Me.menuMain1.MenuItems.Add(Me.mnuView1)
        Me.menuMain1.MenuItems.Add(Me.mnuNew1)
        Me.menuMain1.MenuItems.Add(Me.mnuDelete1)
        Me.menuMain1.MenuItems.Add(Me.mnuLinks1)
        Me.menuMain1.MenuItems.Add(Me.mnuExtras1)
        Me.menuMain1.MenuItems.Add(Me.mnuRefresh1)
        Me.mnuHelp1.Text = "?"
        Me.mnuView1.Text = "View"
        Me.mnuNew1.MenuItems.Add(Me.mnuNewCompany)
        Me.mnuNew1.MenuItems.Add(Me.MenuItem5)
        Me.mnuNew1.MenuItems.Add(Me.mnuNewPerson)
        Me.mnuNew1.Text = "New"
        Me.mnuNewCompany.Text = "Company"
        Me.MenuItem5.Text = "-"
        Me.mnuNewPerson.Text = "Person"
        Me.mnuDelete1.Text = "Delete"
        Me.mnuLinks1.MenuItems.Add(Me.mnuAppoints1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuTasks1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuContacts1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuNotes1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuDocs1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuCalls1)
        Me.mnuLinks1.MenuItems.Add(Me.mnuEmployees1)
        Me.mnuLinks1.Text = "Links"
        Me.mnuAppoints1.Text = "Appointments"
        Me.mnuTasks1.Text = "Tasks"
        Me.mnuContacts1.Text = "Contacts"
        Me.mnuNotes1.Text = "Notes"
        Me.mnuDocs1.Text = "Documents"
        Me.mnuCalls1.Text = "Calls"
        Me.mnuEmployees1.Text = "Employees"
        Me.mnuExtras1.MenuItems.Add(Me.mnuRecentBirthdays1)
        Me.mnuExtras1.MenuItems.Add(Me.mnuRecentAnniversaries1)
        Me.mnuExtras1.MenuItems.Add(Me.mnuViewFiles1)
        Me.mnuExtras1.MenuItems.Add(Me.mnuDateFinCalc)
        Me.mnuExtras1.MenuItems.Add(Me.mnuExportBIMData)
        Me.mnuExtras1.MenuItems.Add(Me.mnuImportBIMData)
        Me.mnuExtras1.Text = "Extras"
        Me.mnuRecentBirthdays1.Text = "Recent Birthdays"
        Me.mnuRecentAnniversaries1.Text = "Recent Anniversaries"
        Me.mnuViewFiles1.Text = "View Files"
        Me.mnuDateFinCalc.Text = "Date && Fin Calculator"
        Me.mnuExportBIMData.Text = "Export BIM Data"
        Me.mnuImportBIMData.Text = "Import BIM Data"
        Me.mnuRefresh1.Text = "Refresh"
        Me.tabProfiles.Controls.Add(Me.treeProfiles)
        Me.tabProfiles.Controls.Add(Me.btnProfileFilter)
        Me.tabProfiles.Controls.Add(Me.txtProfileFilter)
        Me.tabProfiles.Controls.Add(Me.lblProfileFilter)
        Me.tabProfiles.Location = New System.Drawing.Point(4, 4)
        Me.tabProfiles.Size = New System.Drawing.Size(242, 243)
        Me.tabProfiles.Text = "Profiles"
        Me.treeProfiles.ImageList = Me.ilImages
        Me.treeProfiles.Location = New System.Drawing.Point(4, 28)
        Me.treeProfiles.Size = New System.Drawing.Size(232, 212)
        Me.ilImages.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource7"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource8"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource9"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource10"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource11"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource12"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource13"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource14"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource15"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource16"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource17"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource18"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource19"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource20"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource21"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource22"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource23"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource24"), System.Drawing.Image))
        Me.ilImages.Images.Add(CType(resources.GetObject("resource25"), System.Drawing.Image))
        Me.ilImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.btnProfileFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnProfileFilter.Location = New System.Drawing.Point(188, 4)
        Me.btnProfileFilter.Size = New System.Drawing.Size(48, 22)
        Me.btnProfileFilter.Text = "Filter"
        Me.txtProfileFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtProfileFilter.Location = New System.Drawing.Point(44, 4)
        Me.txtProfileFilter.Size = New System.Drawing.Size(140, 22)
        Me.txtProfileFilter.Text = ""
        Me.lblProfileFilter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblProfileFilter.Location = New System.Drawing.Point(4, 8)
        Me.lblProfileFilter.Size = New System.Drawing.Size(40, 16)
        Me.lblProfileFilter.Text = "Filter:"
        Me.menuCompany.MenuItems.Add(Me.menuComViewDetails)
        Me.menuCompany.MenuItems.Add(Me.menuComViewFeatures)
        Me.menuCompany.MenuItems.Add(Me.menuComSortBy)
        Me.menuCompany.MenuItems.Add(Me.menuComNew)
        Me.menuCompany.MenuItems.Add(Me.menuComDelete)
        Me.menuCompany.MenuItems.Add(Me.menuComLinks)
        Me.menuCompany.MenuItems.Add(Me.menuComRefresh)
        Me.menuComViewDetails.Text = "View Details"
        Me.menuComViewFeatures.Text = "View Features"
        Me.menuComSortBy.MenuItems.Add(Me.menuComSortByFirstLast)
        Me.menuComSortBy.MenuItems.Add(Me.menuComSortByLastFirst)
        Me.menuComSortBy.Text = "Sort By..."
        Me.menuComSortByFirstLast.Checked = True
        Me.menuComSortByFirstLast.Text = "First, Last Name"
        Me.menuComSortByLastFirst.Text = "Last, First Name"
        Me.menuComNew.MenuItems.Add(Me.menuComNewCompany)
        Me.menuComNew.MenuItems.Add(Me.menuComNewPerson)
        Me.menuComNew.Text = "New..."
        Me.menuComNewCompany.Text = "Company"
        Me.menuComNewPerson.Text = "Person"
        Me.menuComDelete.Text = "Delete"
        Me.menuComLinks.MenuItems.Add(Me.menuComAppoints)
        Me.menuComLinks.MenuItems.Add(Me.menuComTasks)
        Me.menuComLinks.MenuItems.Add(Me.menuComContacts)
        Me.menuComLinks.MenuItems.Add(Me.menuComNotes)
        Me.menuComLinks.MenuItems.Add(Me.menuComCalls)
        Me.menuComLinks.MenuItems.Add(Me.menuComDocs)
        Me.menuComLinks.MenuItems.Add(Me.menuComEmployees)
        Me.menuComLinks.Text = "Links"
        Me.menuComAppoints.Text = "Appointments"
        Me.menuComTasks.Text = "Tasks"
        Me.menuComContacts.Text = "Contacts"
        Me.menuComNotes.Text = "Notes"
        Me.menuComCalls.Text = "Calls"
        Me.menuComDocs.Text = "Documents"
        Me.menuComEmployees.Text = "Employees"
        Me.menuComRefresh.Text = "Refresh"
        Me.tabAppoints.Controls.Add(Me.cbTo2)
        Me.tabAppoints.Controls.Add(Me.cbFrom2)
        Me.tabAppoints.Controls.Add(Me.Label2)
        Me.tabAppoints.Controls.Add(Me.Label1)
        Me.tabAppoints.Controls.Add(Me.lblDatePicker22)
        Me.tabAppoints.Controls.Add(Me.lblDatePicker2)
        Me.tabAppoints.Controls.Add(Me.txtDetails2)
        Me.tabAppoints.Controls.Add(Me.lstList2)
        Me.tabAppoints.Controls.Add(Me.btnFilter2)
        Me.tabAppoints.Controls.Add(Me.txtFilter2)
        Me.tabAppoints.Controls.Add(Me.lblFilter2)
        Me.tabAppoints.Location = New System.Drawing.Point(4, 4)
        Me.tabAppoints.Size = New System.Drawing.Size(242, 243)
        Me.tabAppoints.Text = "Agenda"
        Me.cbTo2.Checked = True
        Me.cbTo2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbTo2.Location = New System.Drawing.Point(40, 50)
        Me.cbTo2.Size = New System.Drawing.Size(16, 20)
        Me.cbFrom2.Checked = True
        Me.cbFrom2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFrom2.Location = New System.Drawing.Point(40, 30)
        Me.cbFrom2.Size = New System.Drawing.Size(16, 20)
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label2.Location = New System.Drawing.Point(4, 50)
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.Text = "To:"
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(4, 30)
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.Text = "From:"
        Me.lblDatePicker22.Location = New System.Drawing.Point(56, 50)
        Me.lblDatePicker22.Size = New System.Drawing.Size(180, 20)
        Me.lblDatePicker2.Location = New System.Drawing.Point(56, 30)
        Me.lblDatePicker2.Size = New System.Drawing.Size(180, 20)
        Me.txtDetails2.ContextMenu = Me.menuList
        Me.txtDetails2.Location = New System.Drawing.Point(4, 180)
        Me.txtDetails2.Multiline = True
        Me.txtDetails2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails2.Size = New System.Drawing.Size(232, 60)
        Me.txtDetails2.Text = ""
        Me.menuList.MenuItems.Add(Me.mnuListView)
        Me.menuList.MenuItems.Add(Me.mnuListNew)
        Me.menuList.MenuItems.Add(Me.mnuListDelete)
        Me.menuList.MenuItems.Add(Me.mnuListLinks)
        Me.mnuListView.Text = "View"
        Me.mnuListNew.Text = "New"
        Me.mnuListDelete.Text = "Delete"
        Me.mnuListLinks.MenuItems.Add(Me.mnuListContacts)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListCalls)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListNotes)
        Me.mnuListLinks.MenuItems.Add(Me.mnuListDocs)
        Me.mnuListLinks.Text = "Links"
        Me.mnuListContacts.Text = "Contacts"
        Me.mnuListCalls.Text = "Calls"
        Me.mnuListNotes.Text = "Notes"
        Me.mnuListDocs.Text = "Documents"
        Me.lstList2.ContextMenu = Me.menuList
        Me.lstList2.Location = New System.Drawing.Point(4, 72)
        Me.lstList2.Size = New System.Drawing.Size(232, 104)
        Me.lstList2.View = System.Windows.Forms.View.Details
        Me.btnFilter2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnFilter2.Location = New System.Drawing.Point(188, 4)
        Me.btnFilter2.Size = New System.Drawing.Size(48, 22)
        Me.btnFilter2.Text = "Filter"
        Me.txtFilter2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtFilter2.Location = New System.Drawing.Point(44, 4)
        Me.txtFilter2.Size = New System.Drawing.Size(140, 22)
        Me.txtFilter2.Text = ""
        Me.lblFilter2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFilter2.Location = New System.Drawing.Point(4, 8)
        Me.lblFilter2.Size = New System.Drawing.Size(40, 16)
        Me.lblFilter2.Text = "Filter:"
        Me.tabTasks.Controls.Add(Me.cbTo3)
        Me.tabTasks.Controls.Add(Me.cbFrom3)
        Me.tabTasks.Controls.Add(Me.Label3)
        Me.tabTasks.Controls.Add(Me.Label4)
        Me.tabTasks.Controls.Add(Me.lblDatePicker32)
        Me.tabTasks.Controls.Add(Me.lblDatePicker3)
        Me.tabTasks.Controls.Add(Me.txtDetails3)
        Me.tabTasks.Controls.Add(Me.lstList3)
        Me.tabTasks.Controls.Add(Me.btnFilter3)
        Me.tabTasks.Controls.Add(Me.txtFilter3)
        Me.tabTasks.Controls.Add(Me.lblFilter3)
        Me.tabTasks.Location = New System.Drawing.Point(4, 4)
        Me.tabTasks.Size = New System.Drawing.Size(242, 243)
        Me.tabTasks.Text = "Tasks"
        Me.cbTo3.Checked = True
        Me.cbTo3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbTo3.Location = New System.Drawing.Point(40, 50)
        Me.cbTo3.Size = New System.Drawing.Size(16, 20)
        Me.cbFrom3.Checked = True
        Me.cbFrom3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbFrom3.Location = New System.Drawing.Point(40, 30)
        Me.cbFrom3.Size = New System.Drawing.Size(16, 20)
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label3.Location = New System.Drawing.Point(4, 50)
        Me.Label3.Size = New System.Drawing.Size(40, 16)
        Me.Label3.Text = "To:"
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.Label4.Location = New System.Drawing.Point(4, 30)
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.Text = "From:"
        Me.lblDatePicker32.Location = New System.Drawing.Point(56, 50)
        Me.lblDatePicker32.Size = New System.Drawing.Size(180, 20)
        Me.lblDatePicker3.Location = New System.Drawing.Point(56, 30)
        Me.lblDatePicker3.Size = New System.Drawing.Size(180, 20)
        Me.txtDetails3.ContextMenu = Me.menuList
        Me.txtDetails3.Location = New System.Drawing.Point(4, 180)
        Me.txtDetails3.Multiline = True
        Me.txtDetails3.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDetails3.Size = New System.Drawing.Size(232, 60)
        Me.txtDetails3.Text = ""
        Me.lstList3.ContextMenu = Me.menuList
        Me.lstList3.Location = New System.Drawing.Point(4, 72)
        Me.lstList3.Size = New System.Drawing.Size(232, 104)
        Me.lstList3.View = System.Windows.Forms.View.Details
        Me.btnFilter3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnFilter3.Location = New System.Drawing.Point(188, 4)
        Me.btnFilter3.Size = New System.Drawing.Size(48, 22)
        Me.btnFilter3.Text = "Filter"
        Me.txtFilter3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtFilter3.Location = New System.Drawing.Point(44, 4)
        Me.txtFilter3.Size = New System.Drawing.Size(140, 22)
        Me.txtFilter3.Text = ""
        Me.lblFilter3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFilter3.Location = New System.Drawing.Point(4, 8)
        Me.lblFilter3.Size = New System.Drawing.Size(40, 16)
        Me.lblFilter3.Text = "Filter:"
        Me.tabPane.Controls.Add(Me.tabProfiles)
        Me.tabPane.Controls.Add(Me.tabAppoints)
        Me.tabPane.Controls.Add(Me.tabTasks)
        Me.tabPane.Controls.Add(Me.tabSearch)
        Me.tabPane.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.tabPane.SelectedIndex = 0
        Me.tabPane.Size = New System.Drawing.Size(250, 272)
        Me.tabSearch.Controls.Add(Me.lstSearch)
        Me.tabSearch.Controls.Add(Me.btnSearch)
        Me.tabSearch.Controls.Add(Me.txtSearch)
        Me.tabSearch.Controls.Add(Me.lblSearch)
        Me.tabSearch.Location = New System.Drawing.Point(4, 4)
        Me.tabSearch.Size = New System.Drawing.Size(242, 243)
        Me.tabSearch.Text = "Search"
        Me.lstSearch.Location = New System.Drawing.Point(4, 36)
        Me.lstSearch.Size = New System.Drawing.Size(228, 200)
        Me.lstSearch.View = System.Windows.Forms.View.Details
        Me.btnSearch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.btnSearch.Location = New System.Drawing.Point(176, 8)
        Me.btnSearch.Size = New System.Drawing.Size(60, 22)
        Me.btnSearch.Text = "Search"
        Me.txtSearch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSearch.Location = New System.Drawing.Point(60, 8)
        Me.txtSearch.Size = New System.Drawing.Size(112, 22)
        Me.txtSearch.Text = ""
        Me.lblSearch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblSearch.Location = New System.Drawing.Point(8, 8)
        Me.lblSearch.Size = New System.Drawing.Size(52, 22)
        Me.lblSearch.Text = "Lookup:"
        Me.menuMain2.MenuItems.Add(Me.mnuHelp2)
        Me.menuMain2.MenuItems.Add(Me.mnuView2)
        Me.menuMain2.MenuItems.Add(Me.mnuNew2)
        Me.menuMain2.MenuItems.Add(Me.mnuDelete2)
        Me.menuMain2.MenuItems.Add(Me.mnuLinks2)
        Me.menuMain2.MenuItems.Add(Me.mnuRefresh2)
        Me.mnuHelp2.Text = "?"
        Me.mnuView2.Text = "View"
        Me.mnuNew2.Text = "New"
        Me.mnuDelete2.Text = "Delete"
        Me.mnuLinks2.MenuItems.Add(Me.mnuContacts2)
        Me.mnuLinks2.MenuItems.Add(Me.mnuCalls2)
        Me.mnuLinks2.MenuItems.Add(Me.mnuNotes2)
        Me.mnuLinks2.MenuItems.Add(Me.mnuDocs2)
        Me.mnuLinks2.Text = "Links"
        Me.mnuContacts2.Text = "Contacts"
        Me.mnuCalls2.Text = "Calls"
        Me.mnuNotes2.Text = "Notes"
        Me.mnuDocs2.Text = "Documents"
        Me.mnuRefresh2.Text = "Refresh"
        Me.menuCategory.MenuItems.Add(Me.menuCatSortBy)
        Me.menuCategory.MenuItems.Add(Me.menuCatNew)
        Me.menuCategory.MenuItems.Add(Me.menuCatRefresh)
        Me.menuCatSortBy.MenuItems.Add(Me.menuCatSortByCompany)
        Me.menuCatSortBy.MenuItems.Add(Me.menuCatSortByFirstLast)
        Me.menuCatSortBy.MenuItems.Add(Me.menuCatSortByLastFirst)
        Me.menuCatSortBy.Text = "Sort By..."
        Me.menuCatSortByCompany.Checked = True
        Me.menuCatSortByCompany.Text = "Company"
        Me.menuCatSortByFirstLast.Text = "First, Last Name"
        Me.menuCatSortByLastFirst.Text = "Last, First Name"
        Me.menuCatNew.MenuItems.Add(Me.menuCatNewGroup)
        Me.menuCatNew.MenuItems.Add(Me.menuCatNewCompany)
        Me.menuCatNew.MenuItems.Add(Me.menuCatNewPerson)
        Me.menuCatNew.Text = "New..."
        Me.menuCatNewGroup.Text = "Group"
        Me.menuCatNewCompany.Text = "Company"
        Me.menuCatNewPerson.Text = "Person"
        Me.menuCatRefresh.Text = "Refresh"
        Me.menuGroup.MenuItems.Add(Me.menuGrpSortBy)
        Me.menuGroup.MenuItems.Add(Me.menuGrpNew)
        Me.menuGroup.MenuItems.Add(Me.menuGrpRefresh)
        Me.menuGrpSortBy.MenuItems.Add(Me.menuGrpSortByCompany)
        Me.menuGrpSortBy.MenuItems.Add(Me.menuGrpSortByFirstLast)
        Me.menuGrpSortBy.MenuItems.Add(Me.menuGrpSortByLastFirst)
        Me.menuGrpSortBy.Text = "Sort By..."
        Me.menuGrpSortByCompany.Checked = True
        Me.menuGrpSortByCompany.Text = "Company"
        Me.menuGrpSortByFirstLast.Text = "First, Last Name"
        Me.menuGrpSortByLastFirst.Text = "Last, First Name"
        Me.menuGrpNew.MenuItems.Add(Me.menuGrpNewCompany)
        Me.menuGrpNew.MenuItems.Add(Me.menuGrpNewPerson)
        Me.menuGrpNew.Text = "New..."
        Me.menuGrpNewCompany.Text = "Company"
        Me.menuGrpNewPerson.Text = "Person"
        Me.menuGrpRefresh.Text = "Refresh"
        Me.menuPerson.MenuItems.Add(Me.menuPrsViewDetails)
        Me.menuPerson.MenuItems.Add(Me.menuPrsViewFeatures)
        Me.menuPerson.MenuItems.Add(Me.menuPrsDelete)
        Me.menuPerson.MenuItems.Add(Me.menuPrsLinks)
        Me.menuPrsViewDetails.Text = "View Details"
        Me.menuPrsViewFeatures.Text = "View Features"
        Me.menuPrsDelete.Text = "Delete"
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsAppoints)
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsTasks)
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsContacts)
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsNotes)
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsCalls)
        Me.menuPrsLinks.MenuItems.Add(Me.menuPrsDocs)
        Me.menuPrsLinks.Text = "Links"
        Me.menuPrsAppoints.Text = "Appointments"
        Me.menuPrsTasks.Text = "Tasks"
        Me.menuPrsContacts.Text = "Contacts"
        Me.menuPrsNotes.Text = "Notes"
        Me.menuPrsCalls.Text = "Calls"
        Me.menuPrsDocs.Text = "Documents"
        Me.menuDept.MenuItems.Add(Me.menuDeptSortBy)
        Me.menuDept.MenuItems.Add(Me.menuDeptNew)
        Me.menuDept.MenuItems.Add(Me.menuDeptRefresh)
        Me.menuDeptSortBy.MenuItems.Add(Me.menuDeptSortByFirstLast)
        Me.menuDeptSortBy.MenuItems.Add(Me.menuDeptSortByLastFirst)
        Me.menuDeptSortBy.Text = "Sort By..."
        Me.menuDeptSortByFirstLast.Checked = True
        Me.menuDeptSortByFirstLast.Text = "First, Last Name"
        Me.menuDeptSortByLastFirst.Text = "Last, First Name"
        Me.menuDeptNew.MenuItems.Add(Me.menuDeptNewPerson)
        Me.menuDeptNew.Text = "New..."
        Me.menuDeptNewPerson.Text = "Person"
        Me.menuDeptRefresh.Text = "Refresh"
        Me.menuMain4.MenuItems.Add(Me.mnuHelp4)
        Me.menuMain4.MenuItems.Add(Me.mnuStop4)
        Me.menuMain4.MenuItems.Add(Me.mnuClear4)
        Me.mnuHelp4.Text = "?"
        Me.mnuStop4.Enabled = False
        Me.mnuStop4.Text = "Stop"
        Me.mnuClear4.Text = "Clear"
        Me.tmrHour.Interval = 60000
        Me.ClientSize = New System.Drawing.Size(250, 287)
        Me.Controls.Add(Me.tabPane)
        Menu = Me.menuMain1
        Me.Text = "Smarty"
    End Sub

#End Region

End Class
