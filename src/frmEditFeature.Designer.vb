Partial Class frmEditFeature
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblFormat As System.Windows.Forms.Label
    Friend WithEvents lblImp As System.Windows.Forms.Label
    Friend WithEvents optImpLow As System.Windows.Forms.RadioButton
    Friend WithEvents optImpNormal As System.Windows.Forms.RadioButton
    Friend WithEvents optImpHigh As System.Windows.Forms.RadioButton
    Friend WithEvents txtDefValue As System.Windows.Forms.TextBox
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblDesc As System.Windows.Forms.Label
    Friend WithEvents txtLookup As System.Windows.Forms.TextBox
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lblLookup As System.Windows.Forms.Label
    Friend WithEvents lblDefValue As System.Windows.Forms.Label
    Friend WithEvents cbURL As System.Windows.Forms.CheckBox
    Friend WithEvents lblURL As System.Windows.Forms.Label
    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblName = New System.Windows.Forms.Label
        Me.txtName = New System.Windows.Forms.TextBox
        Me.lblType = New System.Windows.Forms.Label
        Me.cmbType = New System.Windows.Forms.ComboBox
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.lblFormat = New System.Windows.Forms.Label
        Me.lblImp = New System.Windows.Forms.Label
        Me.optImpLow = New System.Windows.Forms.RadioButton
        Me.optImpNormal = New System.Windows.Forms.RadioButton
        Me.optImpHigh = New System.Windows.Forms.RadioButton
        Me.txtDefValue = New System.Windows.Forms.TextBox
        Me.lblDefValue = New System.Windows.Forms.Label
        Me.txtDesc = New System.Windows.Forms.TextBox
        Me.lblDesc = New System.Windows.Forms.Label
        Me.txtLookup = New System.Windows.Forms.TextBox
        Me.lblLookup = New System.Windows.Forms.Label
        Me.cbURL = New System.Windows.Forms.CheckBox
        Me.lblURL = New System.Windows.Forms.Label
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'lblName
        '
        Me.lblName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblName.Location = New System.Drawing.Point(8, 8)
        Me.lblName.Size = New System.Drawing.Size(60, 20)
        Me.lblName.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtName.Location = New System.Drawing.Point(72, 4)
        Me.txtName.MaxLength = 50
        Me.txtName.Size = New System.Drawing.Size(164, 22)
        Me.txtName.Text = ""
        '
        'lblType
        '
        Me.lblType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblType.Location = New System.Drawing.Point(8, 40)
        Me.lblType.Size = New System.Drawing.Size(60, 20)
        Me.lblType.Text = "Type:"
        '
        'cmbType
        '
        Me.cmbType.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbType.Location = New System.Drawing.Point(72, 36)
        Me.cmbType.Size = New System.Drawing.Size(164, 24)
        '
        'cmbFormat
        '
        Me.cmbFormat.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbFormat.Location = New System.Drawing.Point(72, 68)
        Me.cmbFormat.Size = New System.Drawing.Size(164, 24)
        '
        'lblFormat
        '
        Me.lblFormat.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFormat.Location = New System.Drawing.Point(8, 72)
        Me.lblFormat.Size = New System.Drawing.Size(60, 20)
        Me.lblFormat.Text = "Format:"
        '
        'lblImp
        '
        Me.lblImp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblImp.Location = New System.Drawing.Point(8, 104)
        Me.lblImp.Size = New System.Drawing.Size(72, 20)
        Me.lblImp.Text = "Importance"
        '
        'optImpLow
        '
        Me.optImpLow.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.optImpLow.Location = New System.Drawing.Point(76, 100)
        Me.optImpLow.Size = New System.Drawing.Size(48, 20)
        Me.optImpLow.Text = "Low"
        '
        'optImpNormal
        '
        Me.optImpNormal.Checked = True
        Me.optImpNormal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.optImpNormal.Location = New System.Drawing.Point(124, 100)
        Me.optImpNormal.Size = New System.Drawing.Size(68, 20)
        Me.optImpNormal.Text = "Normal"
        '
        'optImpHigh
        '
        Me.optImpHigh.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.optImpHigh.Location = New System.Drawing.Point(188, 100)
        Me.optImpHigh.Size = New System.Drawing.Size(52, 20)
        Me.optImpHigh.Text = "High"
        '
        'txtDefValue
        '
        Me.txtDefValue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDefValue.Location = New System.Drawing.Point(72, 156)
        Me.txtDefValue.MaxLength = 50
        Me.txtDefValue.Size = New System.Drawing.Size(160, 22)
        Me.txtDefValue.Text = ""
        '
        'lblDefValue
        '
        Me.lblDefValue.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDefValue.Location = New System.Drawing.Point(8, 160)
        Me.lblDefValue.Size = New System.Drawing.Size(60, 20)
        Me.lblDefValue.Text = "Default:"
        '
        'txtDesc
        '
        Me.txtDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtDesc.Location = New System.Drawing.Point(72, 188)
        Me.txtDesc.MaxLength = 50
        Me.txtDesc.Size = New System.Drawing.Size(160, 22)
        Me.txtDesc.Text = ""
        '
        'lblDesc
        '
        Me.lblDesc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDesc.Location = New System.Drawing.Point(0, 192)
        Me.lblDesc.Size = New System.Drawing.Size(72, 20)
        Me.lblDesc.Text = "Description:"
        '
        'txtLookup
        '
        Me.txtLookup.Enabled = False
        Me.txtLookup.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtLookup.Location = New System.Drawing.Point(72, 220)
        Me.txtLookup.MaxLength = 50
        Me.txtLookup.Size = New System.Drawing.Size(160, 22)
        Me.txtLookup.Text = ""
        Me.txtLookup.Visible = False
        '
        'lblLookup
        '
        Me.lblLookup.Enabled = False
        Me.lblLookup.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblLookup.Location = New System.Drawing.Point(8, 224)
        Me.lblLookup.Size = New System.Drawing.Size(60, 20)
        Me.lblLookup.Text = "Lookup:"
        Me.lblLookup.Visible = False
        '
        'cbURL
        '
        Me.cbURL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cbURL.Location = New System.Drawing.Point(76, 132)
        Me.cbURL.Size = New System.Drawing.Size(16, 20)
        '
        'lblURL
        '
        Me.lblURL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblURL.Location = New System.Drawing.Point(8, 132)
        Me.lblURL.Size = New System.Drawing.Size(64, 20)
        Me.lblURL.Text = "Link:"
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmEditFeature
        '
        Me.Controls.Add(Me.lblURL)
        Me.Controls.Add(Me.cbURL)
        Me.Controls.Add(Me.txtLookup)
        Me.Controls.Add(Me.lblLookup)
        Me.Controls.Add(Me.txtDesc)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.txtDefValue)
        Me.Controls.Add(Me.lblDefValue)
        Me.Controls.Add(Me.optImpHigh)
        Me.Controls.Add(Me.optImpNormal)
        Me.Controls.Add(Me.optImpLow)
        Me.Controls.Add(Me.lblImp)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.lblFormat)
        Me.Controls.Add(Me.cmbType)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblName)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Edit Feature"

    End Sub

End Class
