' Main window of the app, split across partial class files. The constructor takes the splash form,
' lets the designer code build the controls, keeps the splash reference and then sizes the form to
' the screen. The WithEvents fields hold the tab pages, filter boxes, lists, date pickers, main
' menus and context menus, so that event handlers elsewhere in the class can bind to them with
' Handles clauses. The private fields below them hold state that the class's other members share:
' dates, flags, a saved integer and a tab height.
Imports InTheHand.Data.Adoce
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Keeps the splash form passed to the constructor so that other members of the partial class
    ''' can reach it after construction.
    ''' </summary>
    Dim fSplash As frmSplash
    ''' <summary>
    ''' The parameter has the same name as the field, so inside this constructor the bare name
    ''' fSplash means the parameter, not the field.
    ''' </summary>
    Public Sub New(ByRef fSplash As frmSplash)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The Me qualifier is needed because the parameter hides the field; without it the value
        ' would be assigned to the parameter and the field would stay Nothing.
        Me.fSplash = fSplash
        ' Runs after InitializeComponent, so it acts on the form as the designer set it up rather
        ' than on a form with no controls yet.
        ResizeFormToFitScreen(Me)
        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Passes the disposing flag straight to the base form, which disposes the form's own
    ''' resources.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub


    ''' <summary>
    ''' The three tab pages live inside tabPane, declared just below.
    ''' </summary>
    Friend WithEvents tabProfiles As System.Windows.Forms.TabPage
    Friend WithEvents tabAppoints As System.Windows.Forms.TabPage
    Friend WithEvents tabTasks As System.Windows.Forms.TabPage
    Friend WithEvents tabPane As System.Windows.Forms.TabControl
    Friend WithEvents txtProfileFilter As System.Windows.Forms.TextBox
    Friend WithEvents treeProfiles As System.Windows.Forms.TreeView
    ''' <summary>
    ''' Date pickers from the SolviRa library are paired by number with the labels lblDatePicker2,
    ''' lblDatePicker22, lblDatePicker3 and lblDatePicker32 declared further down.
    ''' </summary>
    Friend WithEvents m_picker2 As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents m_picker22 As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents m_picker3 As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents m_picker32 As SolviRa.DateTimePickerControl.DateTimePicker

    Friend WithEvents mnuNotes1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContacts1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTasks1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalls1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAppoints1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLinks1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents mnuEmployees1 As System.Windows.Forms.MenuItem
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    ''' <summary>
    ''' Context menus such as this one, menuGroup, menuCompany, menuPerson and menuDept each own
    ''' their own sort, new and refresh items, so a change to one menu does not carry over to the
    ''' others.
    ''' </summary>
    Friend WithEvents menuCategory As System.Windows.Forms.ContextMenu
    Friend WithEvents lblDatePicker32 As System.Windows.Forms.Label
    Friend WithEvents lblDatePicker22 As System.Windows.Forms.Label
    Friend WithEvents mnuListDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNotes As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatSortBy As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatSortByCompany As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListCalls As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListContacts As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatSortByFirstLast As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatSortByLastFirst As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatNew As System.Windows.Forms.MenuItem
    Friend WithEvents btnFilter3 As System.Windows.Forms.Button
    Friend WithEvents menuCatNewCompany As System.Windows.Forms.MenuItem
    Friend WithEvents menuCatNewPerson As System.Windows.Forms.MenuItem
    Friend WithEvents menuGroup As System.Windows.Forms.ContextMenu
    Friend WithEvents btnFilter2 As System.Windows.Forms.Button
    Friend WithEvents menuGrpSortBy As System.Windows.Forms.MenuItem
    Friend WithEvents menuGrpSortByFirstLast As System.Windows.Forms.MenuItem
    Friend WithEvents menuGrpSortByLastFirst As System.Windows.Forms.MenuItem
    Friend WithEvents btnProfileFilter As System.Windows.Forms.Button
    Friend WithEvents menuGrpNew As System.Windows.Forms.MenuItem
    Friend WithEvents menuGrpNewPerson As System.Windows.Forms.MenuItem
    Friend WithEvents menuCompany As System.Windows.Forms.ContextMenu
    Friend WithEvents lblDatePicker3 As System.Windows.Forms.Label
    Friend WithEvents menuComViewDetails As System.Windows.Forms.MenuItem
    Friend WithEvents menuComViewFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents menuComNewCompany As System.Windows.Forms.MenuItem
    Friend WithEvents lblDatePicker2 As System.Windows.Forms.Label
    Friend WithEvents menuComNewPerson As System.Windows.Forms.MenuItem
    Friend WithEvents menuComDelete As System.Windows.Forms.MenuItem
    Friend WithEvents menuComAppoints As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDocs2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuComTasks As System.Windows.Forms.MenuItem
    Friend WithEvents menuComContacts As System.Windows.Forms.MenuItem
    Friend WithEvents menuComNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNotes2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuComDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalls2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuComCalls As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContacts2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuComEmployees As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLinks2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuComSortBy As System.Windows.Forms.MenuItem
    Friend WithEvents menuComSortByFirstLast As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView2 As System.Windows.Forms.MenuItem
    Friend WithEvents lblFilter3 As System.Windows.Forms.Label
    Friend WithEvents menuComSortByLastFirst As System.Windows.Forms.MenuItem
    Friend WithEvents menuComNew As System.Windows.Forms.MenuItem
    Friend WithEvents menuComLinks As System.Windows.Forms.MenuItem
    Friend WithEvents txtFilter3 As System.Windows.Forms.TextBox
    Friend WithEvents menuPerson As System.Windows.Forms.ContextMenu
    Friend WithEvents menuPrsViewDetails As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsViewFeatures As System.Windows.Forms.MenuItem
    Friend WithEvents lblFilter2 As System.Windows.Forms.Label
    Friend WithEvents menuPrsDelete As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsLinks As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsAppoints As System.Windows.Forms.MenuItem
    Friend WithEvents txtFilter2 As System.Windows.Forms.TextBox
    Friend WithEvents menuPrsTasks As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsContacts As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsNotes As System.Windows.Forms.MenuItem
    Friend WithEvents lblProfileFilter As System.Windows.Forms.Label
    Friend WithEvents menuPrsCalls As System.Windows.Forms.MenuItem
    Friend WithEvents menuPrsDocs As System.Windows.Forms.MenuItem
    Friend WithEvents lstList3 As System.Windows.Forms.ListView
    Friend WithEvents menuComRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents txtDetails3 As System.Windows.Forms.TextBox
    Friend WithEvents txtDetails2 As System.Windows.Forms.TextBox
    Friend WithEvents lstList2 As System.Windows.Forms.ListView
    Friend WithEvents menuCatRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDelete1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNew1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView1 As System.Windows.Forms.MenuItem
    Friend WithEvents menuGrpRefresh As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Two main menus are declared, menuMain1 here and menuMain2 below, each with its own numbered
    ''' set of items.
    ''' </summary>
    Friend WithEvents menuMain1 As System.Windows.Forms.MainMenu
    Friend WithEvents menuGrpSortByCompany As System.Windows.Forms.MenuItem
    Friend WithEvents menuGrpNewCompany As System.Windows.Forms.MenuItem
    Friend WithEvents menuDept As System.Windows.Forms.ContextMenu
    Friend WithEvents menuDeptSortBy As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDocs1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewPerson As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNewCompany As System.Windows.Forms.MenuItem
    Friend WithEvents menuMain2 As System.Windows.Forms.MainMenu

    ''' <summary>
    ''' Integer state shared across the partial class.
    ''' </summary>
    Private iTabPane As Integer
    Private lSavedOID As Integer
    ''' <summary>
    ''' A Date field that is never assigned holds its default, midnight on 1 January of year 1, so
    ''' code reading these fields sees that value until they are set.
    ''' </summary>
    Private dtMyPickedDate As Date
    Private dtMyPickedDate2 As Date
    ''' <summary>
    ''' Field initializers run after MyBase.New and before the rest of the constructor body, so this
    ''' holds the time the form was created.
    ''' </summary>
    Private dtLastChangedPickedDate As Date = Now()
    ''' <summary>
    ''' Starts as False, the Boolean default, until code elsewhere in the class sets it.
    ''' </summary>
    Private bFormLoaded As Boolean
    ''' <summary>
    ''' In VB the 3 is the upper bound, so the array has four elements, indexes 0 to 3, while only
    ''' three tab pages are declared.
    ''' </summary>
    Private bShownPane(3) As Boolean
    ''' <summary>
    ''' A DateTime built from 0 ticks equals DateTime.MinValue, midnight on 1 January of year 1.
    ''' </summary>
    Private dTimeExit As New DateTime(0)
    ''' <summary>
    ''' Set to False explicitly, which is the same as the Boolean default.
    ''' </summary>
    Private bMyAction As Boolean = False
    ''' <summary>
    ''' Int32 is the same type as Integer, so this starts at zero like the other integer fields.
    ''' </summary>
    Private iTabHeight As Int32 = 0

    ''' <summary>
    ''' Declared WithEvents like the designer fields, so handlers elsewhere can bind to this menu's
    ''' events through Handles clauses.
    ''' </summary>
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListDelete As System.Windows.Forms.MenuItem

End Class
