Imports System.IO
Imports InTheHand.PocketOutlook

' Puts the program in a fresh state for a test, as frmSplash and frmMain_Load set it up: a new
' database built from profiles.tdb in a temporary folder and an empty Pocket Outlook store.
Friend Module TestEnv
    Friend Sub Fresh()
        TermADO()
        Dim sStore As String = "/My Documents/pim.xml"
        If File.Exists(sStore) Then File.Delete(sStore)
        pOLA = New OutlookApplication(Nothing)
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "solvira-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        InitADO(Path.Combine(sDir, "profiles.cdb"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "profiles.tdb"), New Label, False)
        InitProcesses()
        sCurCategory = ""
    End Sub

    ' Runs act on the first open form of type T once a modal dialog shows it, then closes that
    ' form, so a handler that calls ShowDialog returns to the test.
    Friend Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms
                                     If TypeOf f Is T AndAlso f.Visible Then
                                         tmr.Stop()
                                         tmr.Dispose()
                                         act(CType(f, T))
                                         f.Close()
                                         Return
                                     End If
                                 Next
                             End Sub
        tmr.Start()
    End Sub
End Module
