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
End Module
