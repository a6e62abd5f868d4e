Partial Class frmDateFinCalc
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents menuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuCalculate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuClear As System.Windows.Forms.MenuItem
    Friend WithEvents lblToL As System.Windows.Forms.Label
    Friend WithEvents lblFromL As System.Windows.Forms.Label
    Friend WithEvents lblDatePickerTo As System.Windows.Forms.Label
    Friend WithEvents lblDatePickerFrom As System.Windows.Forms.Label
    Friend WithEvents lblInL As System.Windows.Forms.Label
    Friend WithEvents cmbIn As System.Windows.Forms.ComboBox
    Friend WithEvents lblDateCalc As System.Windows.Forms.Label
    Friend WithEvents lblSumL As System.Windows.Forms.Label
    Friend WithEvents txtSum As System.Windows.Forms.TextBox
    Friend WithEvents txtDays As System.Windows.Forms.TextBox
    Friend WithEvents txtIntPercent As System.Windows.Forms.TextBox
    Friend WithEvents lblIntPercL As System.Windows.Forms.Label
    Friend WithEvents lblIntCalcL As System.Windows.Forms.Label
    Friend WithEvents lblIntCalc As System.Windows.Forms.Label
    Friend WithEvents lblTotalCalc As System.Windows.Forms.Label
    Friend WithEvents lblTotalL As System.Windows.Forms.Label
    Friend WithEvents sipObj As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.menuMain = New System.Windows.Forms.MainMenu
        Me.mnuCalculate = New System.Windows.Forms.MenuItem
        Me.mnuClear = New System.Windows.Forms.MenuItem
        Me.lblToL = New System.Windows.Forms.Label
        Me.lblFromL = New System.Windows.Forms.Label
        Me.lblDatePickerTo = New System.Windows.Forms.Label
        Me.lblDatePickerFrom = New System.Windows.Forms.Label
        Me.lblInL = New System.Windows.Forms.Label
        Me.cmbIn = New System.Windows.Forms.ComboBox
        Me.lblDateCalc = New System.Windows.Forms.Label
        Me.lblSumL = New System.Windows.Forms.Label
        Me.txtSum = New System.Windows.Forms.TextBox
        Me.txtDays = New System.Windows.Forms.TextBox
        Me.txtIntPercent = New System.Windows.Forms.TextBox
        Me.lblIntPercL = New System.Windows.Forms.Label
        Me.lblIntCalcL = New System.Windows.Forms.Label
        Me.lblIntCalc = New System.Windows.Forms.Label
        Me.lblTotalCalc = New System.Windows.Forms.Label
        Me.lblTotalL = New System.Windows.Forms.Label
        Me.sipObj = New Microsoft.WindowsCE.Forms.InputPanel
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        '
        'menuMain
        '
        Me.menuMain.MenuItems.Add(Me.mnuHelp)
        Me.menuMain.MenuItems.Add(Me.mnuCalculate)
        Me.menuMain.MenuItems.Add(Me.mnuClear)
        '
        'mnuCalculate
        '
        Me.mnuCalculate.Text = "Calculate"
        '
        'mnuClear
        '
        Me.mnuClear.Text = "Clear"
        '
        'lblToL
        '
        Me.lblToL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblToL.Location = New System.Drawing.Point(4, 40)
        Me.lblToL.Size = New System.Drawing.Size(40, 16)
        Me.lblToL.Text = "To:"
        '
        'lblFromL
        '
        Me.lblFromL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblFromL.Location = New System.Drawing.Point(4, 16)
        Me.lblFromL.Size = New System.Drawing.Size(40, 16)
        Me.lblFromL.Text = "From:"
        '
        'lblDatePickerTo
        '
        Me.lblDatePickerTo.Location = New System.Drawing.Point(56, 40)
        Me.lblDatePickerTo.Size = New System.Drawing.Size(180, 20)
        '
        'lblDatePickerFrom
        '
        Me.lblDatePickerFrom.Location = New System.Drawing.Point(56, 16)
        Me.lblDatePickerFrom.Size = New System.Drawing.Size(180, 20)
        '
        'lblInL
        '
        Me.lblInL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblInL.Location = New System.Drawing.Point(4, 76)
        Me.lblInL.Size = New System.Drawing.Size(40, 16)
        Me.lblInL.Text = "are:"
        '
        'cmbIn
        '
        Me.cmbIn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.cmbIn.Items.Add("days")
        Me.cmbIn.Items.Add("weeks")
        Me.cmbIn.Items.Add("months")
        Me.cmbIn.Items.Add("quarters")
        Me.cmbIn.Items.Add("years")
        Me.cmbIn.Location = New System.Drawing.Point(144, 76)
        Me.cmbIn.Size = New System.Drawing.Size(92, 24)
        '
        'lblDateCalc
        '
        Me.lblDateCalc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDateCalc.Location = New System.Drawing.Point(56, 76)
        Me.lblDateCalc.Size = New System.Drawing.Size(84, 20)
        Me.lblDateCalc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblSumL
        '
        Me.lblSumL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblSumL.Location = New System.Drawing.Point(4, 128)
        Me.lblSumL.Size = New System.Drawing.Size(40, 16)
        Me.lblSumL.Text = "Sum:"
        '
        'txtSum
        '
        Me.txtSum.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtSum.Location = New System.Drawing.Point(80, 124)
        Me.txtSum.Size = New System.Drawing.Size(156, 22)
        Me.txtSum.Text = ""
        '
        'txtDays
        '
        Me.txtDays.Location = New System.Drawing.Point(8, 96)
        Me.txtDays.Size = New System.Drawing.Size(56, 20)
        Me.txtDays.Text = ""
        Me.txtDays.Visible = False
        '
        'txtIntPercent
        '
        Me.txtIntPercent.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.txtIntPercent.Location = New System.Drawing.Point(80, 156)
        Me.txtIntPercent.Size = New System.Drawing.Size(156, 22)
        Me.txtIntPercent.Text = ""
        '
        'lblIntPercL
        '
        Me.lblIntPercL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblIntPercL.Location = New System.Drawing.Point(4, 160)
        Me.lblIntPercL.Size = New System.Drawing.Size(72, 16)
        Me.lblIntPercL.Text = "Interest, %"
        '
        'lblIntCalcL
        '
        Me.lblIntCalcL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblIntCalcL.Location = New System.Drawing.Point(4, 196)
        Me.lblIntCalcL.Size = New System.Drawing.Size(68, 16)
        Me.lblIntCalcL.Text = "Interest:"
        '
        'lblIntCalc
        '
        Me.lblIntCalc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblIntCalc.Location = New System.Drawing.Point(84, 196)
        Me.lblIntCalc.Size = New System.Drawing.Size(152, 20)
        Me.lblIntCalc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTotalCalc
        '
        Me.lblTotalCalc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblTotalCalc.Location = New System.Drawing.Point(84, 232)
        Me.lblTotalCalc.Size = New System.Drawing.Size(152, 20)
        Me.lblTotalCalc.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblTotalL
        '
        Me.lblTotalL.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblTotalL.Location = New System.Drawing.Point(4, 232)
        Me.lblTotalL.Size = New System.Drawing.Size(68, 16)
        Me.lblTotalL.Text = "Total:"
        '
        'mnuHelp
        '
        Me.mnuHelp.Text = "?"
        '
        'frmDateFinCalc
        '
        Me.Controls.Add(Me.lblTotalCalc)
        Me.Controls.Add(Me.lblTotalL)
        Me.Controls.Add(Me.lblIntCalc)
        Me.Controls.Add(Me.lblIntCalcL)
        Me.Controls.Add(Me.txtIntPercent)
        Me.Controls.Add(Me.lblIntPercL)
        Me.Controls.Add(Me.txtDays)
        Me.Controls.Add(Me.txtSum)
        Me.Controls.Add(Me.lblSumL)
        Me.Controls.Add(Me.lblDateCalc)
        Me.Controls.Add(Me.cmbIn)
        Me.Controls.Add(Me.lblInL)
        Me.Controls.Add(Me.lblToL)
        Me.Controls.Add(Me.lblFromL)
        Me.Controls.Add(Me.lblDatePickerTo)
        Me.Controls.Add(Me.lblDatePickerFrom)
        Me.Menu = Me.menuMain
        Me.MinimizeBox = False
        Me.Text = "Date & Fin Calculator"

    End Sub

End Class
