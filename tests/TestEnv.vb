Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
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
        ' modOptions keeps the options of the database it read first.
        GetType(frmMain).Assembly.GetType("SolviRa.modOptions").GetField("htOptions", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        InitProcesses()
        sCurCategory = ""
    End Sub

    Friend Function NewContact(ByVal sFirst As String, ByVal sCompany As String, Optional ByVal sLast As String = "Test") As Contact
        Dim c As Contact = pOLA.CreateContact
        c.FirstName = sFirst : c.LastName = sLast : c.CompanyName = sCompany
        c.Save()
        Return c
    End Function

    ' Runs act on the first open form of type T once a modal dialog shows it, ready holds and its
    ' lists are filled (no job of modProc runs: a close while one runs only stops it), then closes
    ' that form, so a handler that calls ShowDialog returns to the test.
    Friend Sub WhenShown(Of T As Form)(ByVal act As Action(Of T), Optional ByVal ready As Func(Of T, Boolean) = Nothing)
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 For i As Integer = 1 To ciProcSearchList
                                     If IsProcessRunning(i) Then Return
                                 Next
                                 For Each f As Form In Application.OpenForms
                                     If TypeOf f Is T AndAlso f.Visible AndAlso (ready Is Nothing OrElse ready(CType(f, T))) Then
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

    ' Runs a private handler of o that no control of a test can raise.
    Friend Sub Raise(ByVal o As Object, ByVal sHandler As String, Optional ByVal sender As Object = Nothing)
        o.GetType().GetMethod(sHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o, New Object() {If(sender, o), EventArgs.Empty})
    End Sub

    <DllImport("libc")> Private Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", EntryPoint:="open")> Private Function openfd(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function

    ' Runs act with file descriptor 1 sent to a file and returns what was written there: the coredll
    ' stand-in prints "verb file" for each document the program opens.
    Friend Function Stdout(ByVal act As Action) As String
        Dim sFile As String = Path.GetTempFileName()
        Dim fd As Integer = openfd(sFile, &H241, &O644) ' O_WRONLY | O_CREAT | O_TRUNC
        Dim saved As Integer = dup(1)
        dup2(fd, 1)
        Try
            act()
        Finally
            dup2(saved, 1) : close(saved) : close(fd)
        End Try
        Dim sOut As String = File.ReadAllText(sFile).Trim()
        File.Delete(sFile)
        Return sOut
    End Function
End Module
