Imports System.IO

Public Class DatabaseTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own empty folder; this
    ''' field must stay above sCdb, whose initializer reads it.
    ''' </summary>
    Private ReadOnly sDir As String = Path.Combine(Path.GetTempPath(), "solvira-db-" & Guid.NewGuid().ToString("N"))
    Private sCdb As String = Path.Combine(sDir, "profiles.cdb")
    Private sTdb As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "profiles.tdb")
    Private ReadOnly lbl As New Label

    Private Sub Init()
        Directory.CreateDirectory(sDir)
        InitADO(sCdb, sTdb, lbl, False)
    End Sub

    <Fact>
    Public Sub InitADOBuildsMissingDatabaseWithSeedTemplates()
        ' Finally runs TermADO even when an assertion throws, so a failed test does not leave the
        ' database open for the next Init.
        Try
            Init()
            Assert.True(File.Exists(sCdb))
            Assert.Equal(3, AdoGetRowCount("SELECT * FROM CONTACT_TEMPLATES"))
            ' CObj boxes the expected value, so Assert.Equal compares with Object.Equals: the
            ' field must come back as an Integer, because a boxed Long 1 would not match.
            Assert.Equal(CObj(1), AdoGetFirstField("SELECT CT_ID FROM CONTACT_TEMPLATES WHERE CT_NAME='Common Company Profile'"))
            Assert.Equal(CObj("Stock Exchange Symbol"), AdoGetFirstField("SELECT CTD_NAME FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=2"))
            Assert.Equal(CObj(False), AdoGetFirstField("SELECT CTD_DEPR FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_ID=2"))
        Finally
            TermADO()
        End Try
    End Sub

    <Fact>
    Public Sub OptionInsertedThenEditedSurvivesReopen()
        Dim sName As String = "DbTest" & Guid.NewGuid().ToString("N")
        Try
            Init()
            Assert.Equal("", GetOption(sName))
            SetOption(sName, "one")
            ' The second call must update the row the first one inserted; the row count after
            ' reopening shows that no duplicate was added.
            SetOption(sName, "two")
            TermADO()
            Init()
            Assert.Equal(CObj("two"), AdoGetFirstField("SELECT OPT_VALUE FROM OPTIONS WHERE OPT_NAME='" & sName & "'"))
            Assert.Equal(1, AdoGetRowCount("SELECT * FROM OPTIONS WHERE OPT_NAME='" & sName & "'"))
            Assert.Equal("two", GetOption(sName))
        Finally
            TermADO()
        End Try
    End Sub

    <Fact>
    Public Sub GroupAddedOnceAndFoundWithoutCase()
        Try
            Init()
            Dim iID As Integer = AddGroupAsNeeded("Friends", "Business")
            Assert.NotEqual(0, iID)
            ' The lookup ignores case in both name and category, so the second call returns the
            ' first ID, and the stored name keeps the first call's spelling.
            Assert.Equal(iID, AddGroupAsNeeded("FRIENDS", "business"))
            Assert.Equal("Friends", GetGroupName(iID))
        Finally
            TermADO()
        End Try
    End Sub
End Class
