Partial Public Class frmSplash
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    Friend WithEvents pboxLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.

    Friend WithEvents progressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents __lblCompany As System.Windows.Forms.Label
    Friend WithEvents __lblProduct As System.Windows.Forms.Label
    Friend WithEvents __lblTM As System.Windows.Forms.Label
    Friend WithEvents __lblPresents As System.Windows.Forms.Label
    Friend WithEvents __lblCompany2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSplash))
        Me.__lblCompany = New System.Windows.Forms.Label
        Me.__lblTM = New System.Windows.Forms.Label
        Me.pboxLogo = New System.Windows.Forms.PictureBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.progressBar = New System.Windows.Forms.ProgressBar
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.__lblProduct = New System.Windows.Forms.Label
        Me.__lblPresents = New System.Windows.Forms.Label
        Me.__lblCompany2 = New System.Windows.Forms.Label
        '
        '__lblCompany
        '
        Me.__lblCompany.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.__lblCompany.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.__lblCompany.Location = New System.Drawing.Point(8, 24)
        Me.__lblCompany.Size = New System.Drawing.Size(224, 20)
        Me.__lblCompany.Text = "Northwind Labs Ltd."
        Me.__lblCompany.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '__lblTM
        '
        Me.__lblTM.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.__lblTM.ForeColor = System.Drawing.SystemColors.Desktop
        Me.__lblTM.Location = New System.Drawing.Point(72, 64)
        Me.__lblTM.Size = New System.Drawing.Size(160, 24)
        Me.__lblTM.Text = "Trial Version of"
        Me.__lblTM.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.__lblTM.Visible = False
        '
        'pboxLogo
        '
        Me.pboxLogo.Image = CType(resources.GetObject("pboxLogo.Image"), System.Drawing.Image)
        Me.pboxLogo.Location = New System.Drawing.Point(8, 72)
        Me.pboxLogo.Size = New System.Drawing.Size(64, 64)
        Me.pboxLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        '
        'lblDescription
        '
        Me.lblDescription.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular)
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblDescription.Location = New System.Drawing.Point(16, 176)
        Me.lblDescription.Size = New System.Drawing.Size(216, 80)
        '
        'progressBar
        '
        Me.progressBar.Location = New System.Drawing.Point(8, 144)
        Me.progressBar.Size = New System.Drawing.Size(224, 24)
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular)
        Me.lblCopyright.Location = New System.Drawing.Point(8, 256)
        Me.lblCopyright.Size = New System.Drawing.Size(224, 24)
        Me.lblCopyright.Text = "© 2004 Northwind Labs Ltd. All rights reserved."
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '__lblProduct
        '
        Me.__lblProduct.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.__lblProduct.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.__lblProduct.Location = New System.Drawing.Point(72, 88)
        Me.__lblProduct.Size = New System.Drawing.Size(160, 48)
        Me.__lblProduct.Text = "Smarty 2.0.0"
        Me.__lblProduct.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        '__lblPresents
        '
        Me.__lblPresents.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.__lblPresents.ForeColor = System.Drawing.SystemColors.Desktop
        Me.__lblPresents.Location = New System.Drawing.Point(72, 56)
        Me.__lblPresents.Size = New System.Drawing.Size(160, 24)
        Me.__lblPresents.Text = "present"
        Me.__lblPresents.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.__lblPresents.Visible = False
        '
        '__lblCompany2
        '
        Me.__lblCompany2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.__lblCompany2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.__lblCompany2.Location = New System.Drawing.Point(8, 4)
        Me.__lblCompany2.Size = New System.Drawing.Size(224, 20)
        Me.__lblCompany2.Text = "Fabrikam LLC and"
        Me.__lblCompany2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'frmSplash
        '
        Me.BackColor = System.Drawing.Color.Azure
        Me.ClientSize = New System.Drawing.Size(234, 279)
        Me.ControlBox = False
        Me.Controls.Add(Me.__lblCompany2)
        Me.Controls.Add(Me.__lblPresents)
        Me.Controls.Add(Me.__lblTM)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.progressBar)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.pboxLogo)
        Me.Controls.Add(Me.__lblProduct)
        Me.Controls.Add(Me.__lblCompany)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Smarty"

    End Sub

#End Region

End Class
