' Declares the fields and constructors of the profile form, whose controls are created by
' InitializeComponent in the other part of this partial class. Both constructors follow the same
' order: base constructor, control creation, InitLabels, then fitting the form to the screen; the
' second one also switches the tab control to a requested page. bFormInited is set to True as the
' very last step, so it reads False for the whole of construction, including while a tab change
' raises SelectedIndexChanged. The other fields hold Boolean flags and cached values used by the
' form's members.
Option Strict Off
Option Explicit On

Imports Microsoft.WindowsCE.Forms
Imports SolviRa.DateTimePickerControl

Partial Public Class frmProfile
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	''' <summary>
	''' Leaves whichever tab page InitializeComponent selected, and otherwise follows the same steps
	''' as the overload that takes a tab index.
	''' </summary>
	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitLabels()

        ' Runs after InitializeComponent and InitLabels, so the form it adjusts already holds all
        ' of its controls.
        modLayout.ResizeFormToFitScreen(Me)
        ' Set only after every other step, so any code reading the flag during construction sees
        ' False.
        bFormInited = True
    End Sub

    ' Constructor
    Public Sub New(ByVal iInitialTab As Integer)
        ' Same setup order as the parameterless constructor; only the tab selection and its
        ' placement before the flag differ.
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        InitLabels()

        ' Resizing happens before the tab switch, so the requested page is shown on an already
        ' fitted form.
        modLayout.ResizeFormToFitScreen(Me)

        ' A negative index keeps the current tab, and an index equal to the current one skips the
        ' assignment, so no SelectedIndexChanged fires for it; for example 2 while page 0 is
        ' selected switches to the third page. And evaluates both comparisons, which is harmless
        ' here because neither has side effects.
        If iInitialTab >= 0 And iInitialTab <> Me.tabPane.SelectedIndex Then
            Me.tabPane.SelectedIndex = iInitialTab
        End If
        ' Assigned after the tab switch, so handlers triggered by that switch still see False.
        bFormInited = True
    End Sub

    ''' <summary>
    ''' Forwards straight to the base form, whose Dispose also disposes the child controls it holds.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

#End Region

#Region "Local variables"

    ''' <summary>
    ''' Dim at class level makes this field Private, like the explicitly declared ones below.
    ''' </summary>
    Dim iTabHeight As Integer = 0
    Private sSelDetail As String
    Private sThisCompanyName As String
    Private sOldValue As String
    Private bUpdated As Boolean
    ''' <summary>
    ''' The three flags start False for every new instance of the form.
    ''' </summary>
    Private bMyAction As Boolean = False
    Private bShowAll As Boolean = False
    Private bEditable As Boolean = False
    ''' <summary>
    ''' Both profile IDs start at 0 until the form's other members assign them.
    ''' </summary>
    Private lUpdatedProfileID As Integer = 0
    ''' <summary>
    ''' Typed as Object, so uses of these two fields are late bound; Option Strict Off at the top of
    ''' the file permits that.
    ''' </summary>
    Private sOrigDetail As Object
    Private sDetailText As Object
    Private lSelProfileID As Integer = 0
    Private bUpdatedNotes As Boolean = False
    ''' <summary>
    ''' Each of these flags starts False in every new form instance.
    ''' </summary>
    Private bInitedTab1 As Boolean = False
    Private bInitedTab2 As Boolean = False
    Private bInitedTab3 As Boolean = False
    Private bFormInited As Boolean = False

    ''' <summary>
    ''' Because these are WithEvents fields, any handler declared with a Handles clause on one of
    ''' them is attached whenever a control is assigned to that field.
    ''' </summary>
    Friend WithEvents tabPane As System.Windows.Forms.TabControl
    Friend WithEvents lblAppoint As clsLabel
    Friend WithEvents lblTask As clsLabel
    Friend WithEvents lblContact As clsLabel
    Friend WithEvents lblNote As clsLabel
    Friend WithEvents lblDoc As clsLabel
    Friend WithEvents lblCall As clsLabel
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuViewDetails As System.Windows.Forms.MenuItem
    Friend WithEvents mnuStockExchange As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEmployees As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents menuList As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuListDetails As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListStockExchange As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListSendMail As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSendMail As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContacts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLinks As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Date and time pickers come from the imported SolviRa.DateTimePickerControl library rather
    ''' than from System.Windows.Forms.
    ''' </summary>
    Friend WithEvents m_picker3 As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents mnuAppoints As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTasks As System.Windows.Forms.MenuItem
    Friend WithEvents m_picker2 As SolviRa.DateTimePickerControl.DateTimePicker
    Friend WithEvents mnuNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCalls As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList2AllowEditing As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A form shows one MainMenu at a time through its Menu property, so the separate MainMenu
    ''' fields here and below are whole menu bars that can be swapped.
    ''' </summary>
    Friend WithEvents menuMain3 As System.Windows.Forms.MainMenu
    Friend WithEvents cmbTemplate As System.Windows.Forms.ComboBox
    Friend WithEvents lblTemplate As System.Windows.Forms.Label
    Friend WithEvents lstProfile As System.Windows.Forms.ListView
    Friend WithEvents mnuTemplate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeature As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTemplateAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTemplateDel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureDel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListFeatureEdit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListFeatureNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListFeatureDel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCmbTemplateAdd As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCmbTemplateDel As System.Windows.Forms.MenuItem
    Friend WithEvents lstDetails As System.Windows.Forms.ListView
    Friend WithEvents mnuListLinks As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListAppoints As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListTasks As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListEmployees As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListShowAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuShowAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAllowEditing As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListAllowEditing As System.Windows.Forms.MenuItem
    Friend WithEvents tabDetails As System.Windows.Forms.TabPage
    Friend WithEvents tabFeatures As System.Windows.Forms.TabPage
    Friend WithEvents _lblTasks As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents _lblAppoints As System.Windows.Forms.Label
    Friend WithEvents _lblCalls As System.Windows.Forms.Label
    Friend WithEvents _lblDocs As System.Windows.Forms.Label
    Friend WithEvents _lblNotes As System.Windows.Forms.Label
    Friend WithEvents _lblContacts As System.Windows.Forms.Label
    Friend WithEvents btnEditGroups As System.Windows.Forms.Button
    Friend WithEvents cmbDetails As System.Windows.Forms.ComboBox
    Friend WithEvents txtDetails As System.Windows.Forms.TextBox
    Friend WithEvents cbLink As System.Windows.Forms.CheckBox
    Friend WithEvents menuMain2 As System.Windows.Forms.MainMenu
    Friend WithEvents lblFeature As System.Windows.Forms.Label
    Friend WithEvents cmbDetails2 As System.Windows.Forms.ComboBox
    Friend WithEvents menuCmb2 As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuCmbTemplateEdit As System.Windows.Forms.MenuItem
    Friend WithEvents menuList2 As System.Windows.Forms.ContextMenu
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuListFollowLink As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFollowLink As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListDocs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListNotes As System.Windows.Forms.MenuItem
    Friend WithEvents mnuListCalls As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' InputPanel is the Windows CE soft input panel, whose appearance can change the space left
    ''' for the form.
    ''' </summary>
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuTemplateEdit As System.Windows.Forms.MenuItem
    Friend WithEvents txtDetails2 As System.Windows.Forms.TextBox
    Friend WithEvents mnuListContacts As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFeatureNew As System.Windows.Forms.MenuItem
    Friend WithEvents mnu2View As System.Windows.Forms.MenuItem
    Friend WithEvents mnu2ShowAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnu2AllowEditing As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList2ShowAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuList2Feature As System.Windows.Forms.MenuItem
    Friend WithEvents tabNotes As System.Windows.Forms.TabPage
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents mnuDelete As System.Windows.Forms.MenuItem
    Friend WithEvents mnu2Help As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' The last of the WithEvents menu items; like the rest it is only usable once a MenuItem has
    ''' been assigned to it.
    ''' </summary>
    Friend WithEvents mnu3Help As System.Windows.Forms.MenuItem
#End Region

End Class
