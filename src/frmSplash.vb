' Shows a splash screen that starts the program and then hosts its main window. The designer
' labels are swapped for clsLabel copies, and Load decides which of them to show. Load then
' reports progress while it prepares the work directory, database and processes. Any failure is
' stored in the shared sErrMsg instead of stopping start-up. The main form is then run in a nested
' message loop from inside Load.
Imports System.Reflection
Imports System.IO

Public Class frmSplash

    Friend WithEvents lblCompany As clsLabel
    Friend WithEvents lblCompany2 As clsLabel
    Friend WithEvents lblTM As clsLabel
    Friend WithEvents lblPresents As clsLabel
    Friend WithEvents lblProduct As clsLabel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Initialize labels
        InitLabels()

        'resize the form
        ResizeFormToFitScreen(Me)

    End Sub

    Private Sub ShowProgress(ByVal iPercent As Integer, ByRef sDesc As String)
        ' Steps are given in tenths and scaled by integer division, so 3 becomes 300 \ 10 = 30.
        iPercent = iPercent * 100 \ 10
        progressBar.Value = iPercent
        lblDescription.Text = sDesc
        ' Lets the form repaint the bar and text, because Load is still running on the UI thread.
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' The original label is read here and only disposed at the end, so every property is copied
    ''' before it goes away.
    ''' </summary>
    Private Sub SetupLabel(ByRef lblNew As clsLabel, ByRef lblOrig As Label, ByVal foreColor As Color)
        Me.Controls.Add(lblNew)
        lblOrig.Visible = False
        With lblNew
            .Left = lblOrig.Left
            .Top = lblOrig.Top
            .Width = lblOrig.Width
            .Height = lblOrig.Height
            .Text = lblOrig.Text
            .TextAlignment = lblOrig.TextAlign
            .BackColor = Me.BackColor
            .ForeColor = foreColor
            .Font = lblOrig.Font
            .FontName = lblOrig.Font.Name
            .FontSize = CInt(lblOrig.Font.Size)
            .FontStyle = lblOrig.Font.Style

        End With
        Me.Controls.Remove(lblOrig)
        lblOrig.Dispose()
    End Sub


    Private Sub InitLabels()

        lblCompany = New clsLabel
        SetupLabel(lblCompany, __lblCompany, Color.Blue)
        lblCompany.Visible = True

        lblCompany2 = New clsLabel
        SetupLabel(lblCompany2, __lblCompany2, Color.Blue)
        lblCompany2.Visible = True

        ' The trademark and presents labels start hidden, and Load shows one of them once the mode
        ' is known.
        lblTM = New clsLabel
        SetupLabel(lblTM, __lblTM, Color.CadetBlue)
        lblTM.Visible = False

        lblPresents = New clsLabel
        SetupLabel(lblPresents, __lblPresents, Color.CadetBlue)
        lblPresents.Visible = False

        lblProduct = New clsLabel
        SetupLabel(lblProduct, __lblProduct, Color.Blue)
        lblProduct.Visible = True


    End Sub
    Private Sub frmSplash_Load(ByVal sender As Object, _
                          ByVal e As System.EventArgs) _
                          Handles MyBase.Load

        ' Cleared first so that only errors from this run are reported.
        sErrMsg = ""

        Try
            'Update version
            Me.Text = "Smarty"

            ' Before the start year no range is shown and after it a range up to the current year
            ' is shown. In the start year itself the designer text stays.
            If Year(Now) < 2004 Then
                lblCopyright.Text = "© Northwind Labs Ltd. All rights reserved."
            ElseIf Year(Now) > 2004 Then
                lblCopyright.Text = "© 2004 - " & Year(Now) & " Northwind Labs Ltd. All rights reserved."
            End If

            With System.Reflection.Assembly.GetExecutingAssembly().GetName().Version()
                lblProduct.Text = "Smarty " & CStr(.Major) & "." & CStr(.Minor) & "." & CStr(.Build)
            End With
            Application.DoEvents()

            Dim sAppExePath As String

            ' The template database sits next to the executable, not in the work directory.
            sAppExePath = System.Reflection.Assembly.GetExecutingAssembly().Location
            sAppExePath = Path.GetDirectoryName(sAppExePath)

            'Get paths
            If Not Directory.Exists(sWorkDirectory) Then Directory.CreateDirectory(sWorkDirectory)

            If sErrMsg = "" Then
                ' A trial build shows the trademark label, and an expired trial is marked with "*"
                ' until the message text is set after the Try.
                If IsTVMode() Then
                    lblTM.Visible = True
                    lblPresents.Visible = False
                    If IsTVExp(sWorkDirectory) Then
                        sErrMsg = "*"
                    End If
                Else
                    lblTM.Visible = False
                    lblPresents.Visible = True
                End If
            End If

            ShowProgress(3, "Connecting to database")

            Dim sDBNAME As String

            sDBNAME = sWorkDirectory & "\profiles.cdb"
            ' The working copy lives in the work directory, and lblDescription is passed in for
            ' status text.
            InitADO(sDBNAME, sAppExePath & "\profiles.tdb", lblDescription, False)


            ShowProgress(4, "Initializing processes")
            InitProcesses()

            Randomize()


        Catch ex As Exception
            ' Any exception here overwrites the message, including the trial "*" marker.
            sErrMsg = "Error initializing Smarty: " & ex.Message
        End Try

        If sErrMsg = "*" Then sErrMsg = "Trial period has expired!"

        Try
            ShowProgress(7, "Initializing main screen")
            ' The main form is created even when sErrMsg holds an error.
            Dim frmMN As New frmMain(Me)
            ShowProgress(9, "Initializing main screen")
            Cursor.Current = Cursors.WaitCursor
            ' Blocks inside Load until the main form's loop ends.
            Application.Run(frmMN)
            frmMN.Dispose()
            frmMN = Nothing
            ' The splash was closed while the main window ran, so its own message loop ends here.
            Application.ExitThread()
        Catch ex As Exception
            MsgBox("Error running Smarty: " & ex.Message)
            Me.Close()
            ' The main window has already closed the splash, so Close cannot end its loop, and under
            ' Mono a main window that closed itself in Load (a start error) throws here and leaves
            ' ExitThread no loop to reach. The program ends instead.
            End
        End Try


    End Sub

End Class
