''' <summary>
''' Fills list views with items linked to a record: notes, calls and documents come straight from
''' database rows, while appointments, tasks and contacts are looked up in Pocket Outlook by the
''' object id stored in each row, and employees are read from Outlook contacts filtered by company.
''' Each fill is bracketed by BegProcess and EndProcess with a process constant of its own, checks
''' ShouldProcessStop before every row and yields with Application.DoEvents after each added item.
''' ShellExec opens a linked file with its associated program after RequestProcessesStop.
''' </summary>
Module modLinkedDocs

'Linked Notes, Calls, Appointments, Tasks, Contacts, Files, etc.

    'Opens the given file with its associated application
    Public Sub ShellExec(ByRef sFileName As String, ByRef sParams As String)
        Try
            ' Called before the document is opened; any exception from here on is shown in a
            ' message box and swallowed rather than passed to the caller.
            RequestProcessesStop()

            ' sParams is ByRef, so this also clears the caller's variable; the value passed in is
            ' never used.
            sParams = ""
            Dim sDir As String
            sDir = System.Reflection.Assembly.GetExecutingAssembly().GetName.CodeBase
            sDir = System.IO.Path.GetDirectoryName(sDir)

            clsSysAPI.OpenDocument("open", sFileName)

        Catch excep As Exception
            MsgBox("Error executing '" & sFileName & "': " & excep.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Clears lst and adds one item per row of sSQL, sorted by the subject column, passing the ID
    ''' column, the subject text, an icon and the formatted date to NewListViewItem. The field
    ''' arguments are column names spliced into the SQL and used to read the recordset, so sSQL must
    ''' be a bare query with no ORDER BY of its own.
    ''' </summary>
    Public Sub PopulateNotesList(ByRef lst As ListView, ByVal sSQL As String, _
                                ByVal sFldID As String, ByVal sFldSubject As String, _
                                ByVal sFldDate As String, ByVal sFldFile As String)
        ' When BegProcess refuses, the sub returns before the Try, so EndProcess is not called for
        ' a process that never began.
        If Not BegProcess(ciProcNotesList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL & " ORDER BY " & sFldSubject)
            ' Exit Sub inside the Try still runs the Finally block, so EndProcess is reached even
            ' when AdoSelect returns Nothing.
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer
            Dim itm As ListViewItem
            ' Slot 1 holds the date column; slot 0 is left untouched by this code, and the same
            ' array is reused for every row.
            Dim sFields(1) As String
            While Not rs.EOF
                If ShouldProcessStop(ciProcNotesList) Then Exit While
                ' A null file field marks a plain memo note; any value, even an empty string,
                ' picks the file icon.
                If IsDBNull(rs.Fields(sFldFile).Value) Then
                    icon_index = ciIconNoteMemo
                Else
                    icon_index = ciIconNoteFile
                End If
                ' Dates that fail IsDateOk show as an empty cell instead of reaching CDate.
                If IsDateOk(rs.Fields(sFldDate).Value) Then
                    sFields(1) = GetGeneralDate(CDate(rs.Fields(sFldDate).Value), True)
                Else
                    sFields(1) = ""
                End If
                itm = NewListViewItem(CStr(rs.Fields(sFldID).Value), CStr(rs.Fields(sFldSubject).Value), icon_index, sFields)
                lst.Items.Add(itm)
                Application.DoEvents()
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing

        Catch excep As Exception
            MsgBox("Error populating notes list: " & excep.Message)
        Finally
            EndProcess(ciProcNotesList)
        End Try

    End Sub

    ''' <summary>
    ''' Same row-by-row fill as the notes list, with a third column for the open flag; rows sort by
    ''' the open column first and subject second, so calls with the same open state are listed
    ''' alphabetically together.
    ''' </summary>
    Public Sub PopulateCallsList(ByRef lst As ListView, ByVal sSQL As String, _
                                ByVal sFldID As String, ByVal sFldSubject As String, _
                                ByVal sFldDate As String, ByVal sFldOpen As String, _
                                ByVal sFldFile As String)
        If Not BegProcess(ciProcCallsList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL & " ORDER BY " & sFldOpen & ", " & sFldSubject)
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer
            Dim itm As ListViewItem
            Dim sFields(2) As String
            While Not rs.EOF
                If ShouldProcessStop(ciProcCallsList) Then Exit While
                ' An attached file wins over the open state: such a call gets the note-file icon
                ' whatever its flag, and only calls without a file show the open or closed icon.
                ' The open field is read through CBool, so a null there throws and the outer
                ' handler ends the whole fill.
                If IsDBNull(rs.Fields(sFldFile).Value) Then
                    If CBool(rs.Fields(sFldOpen).Value) Then
                        icon_index = ciIconCallOpen
                    Else
                        icon_index = ciIconCallClosed
                    End If
                Else
                    icon_index = ciIconNoteFile
                End If

                If IsDateOk(rs.Fields(sFldDate).Value) Then
                    sFields(1) = GetGeneralDate(CDate(rs.Fields(sFldDate).Value), True)
                Else
                    sFields(1) = ""
                End If

                ' For example, an open value of True gives "Yes" in column 2 and, with no file,
                ' the open-call icon.
                If CBool(rs.Fields(sFldOpen).Value) Then
                    sFields(2) = "Yes"
                Else
                    sFields(2) = "No"
                End If
                itm = NewListViewItem(CStr(rs.Fields(sFldID).Value), CStr(rs.Fields(sFldSubject).Value), icon_index, sFields)
                lst.Items.Add(itm)
                Application.DoEvents()
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing
        Catch excep As Exception
            MsgBox("Error populating calls list: " & excep.Message)
        Finally
            EndProcess(ciProcCallsList)
        End Try
    End Sub

    ''' <summary>
    ''' Lists appointments whose Pocket Outlook object ids are stored in column sFldID of sSQL's
    ''' rows, in the order sSQL returns them, since no ORDER BY is added. Rows whose appointment
    ''' lookup throws are deleted from sTable by their primary key sFldPK while the list is built.
    ''' </summary>
    Public Sub PopulateAppointsList(ByRef lst As ListView, ByVal sSQL As String, _
                                    ByVal sFldID As String, ByVal sTable As String, _
                                    ByVal sFldPK As String)
        If Not BegProcess(ciProcAppointsList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL)
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer, oid As Integer
            Dim itm As ListViewItem
            Dim sDelSql As String
            Dim sFields(2) As String
            Dim app As InTheHand.PocketOutlook.Appointment
            While Not rs.EOF
                If ShouldProcessStop(ciProcAppointsList) Then Exit While
                ' A null id becomes 0, which is then passed to GetItemFromOid like any other id.
                If Not IsDBNull(rs.Fields(sFldID).Value) Then
                    oid = CInt(rs.Fields(sFldID).Value)
                Else
                    oid = 0
                End If
                ' Reset for each row so the Finally block never disposes the previous row's
                ' appointment a second time.
                app = Nothing
                Try
                    ' Any exception from the lookup, icon, dates or name lands in the inner
                    ' handler, which skips only this row; the loop then moves on to the next one.
                    app = CType(pOLA.GetItemFromOid(oid, InTheHand.PocketOutlook.ItemType.Appointment), InTheHand.PocketOutlook.Appointment)
                    icon_index = GetAppointIcon(app)

                    If IsDateOk(app.Start) Then
                        sFields(1) = GetGeneralDate(app.Start, True)
                    Else
                        sFields(1) = ""
                    End If

                    If IsDateOk(app.End) Then
                        sFields(2) = GetGeneralDate(app.End, True)
                    Else
                        sFields(2) = ""
                    End If
                    itm = NewListViewItem(CStr(oid), GetAppointName(app), icon_index, sFields)
                    lst.Items.Add(itm)
                    Application.DoEvents()
                Catch excep As Exception
                    MsgBox("Error finding appointment " & CStr(oid) & ": " & excep.Message)
                    ' The primary key is read as an integer and spliced in unquoted; for sTable X,
                    ' sFldPK ID and key 7 the statement is DELETE FROM X WHERE ID=7. If this read
                    ' or AdoUpdate throws, the outer handler ends the fill.
                    sDelSql = "DELETE FROM " & sTable & " WHERE " & sFldPK & "=" & CStr(CInt(rs.Fields(sFldPK).Value))
                    AdoUpdate(sDelSql)
                Finally
                    ' Runs on success and on failure, releasing the Outlook item fetched for this
                    ' row.
                    If Not app Is Nothing Then app.Dispose()
                    app = Nothing
                End Try
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing
        Catch excep As Exception
            MsgBox("Error populating appointments list: " & excep.Message)
        Finally
            EndProcess(ciProcAppointsList)
        End Try
    End Sub

    ''' <summary>
    ''' Lists linked documents sorted by their URL column, each with the same file icon, the URL as
    ''' item text and the date in column 1.
    ''' </summary>
    Public Sub PopulateDocsList(ByRef lst As ListView, ByVal sSQL As String, _
                                ByVal sFldID As String, ByVal sFldURL As String, _
                                ByVal sFldDate As String, ByVal sFldDesc As String)
        If Not BegProcess(ciProcDocsList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL & " ORDER BY " & sFldURL)
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer
            Dim itm As ListViewItem
            Dim sFields(1) As String
            While Not rs.EOF
                If ShouldProcessStop(ciProcDocsList) Then Exit While
                icon_index = ciIconFileFile
                If IsDateOk(rs.Fields(sFldDate).Value) Then
                    sFields(1) = GetGeneralDate(CDate(rs.Fields(sFldDate).Value), True)
                Else
                    sFields(1) = ""
                End If
                itm = NewListViewItem(CStr(rs.Fields(sFldID).Value), CStr(rs.Fields(sFldURL).Value), icon_index, sFields)
                lst.Items.Add(itm)
                Application.DoEvents()
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing
        Catch excep As Exception
            MsgBox("Error populating documents list: " & excep.Message)
        Finally
            EndProcess(ciProcDocsList)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the appointments list step for step with Outlook tasks, showing the start date in
    ''' column 1 and the due date in column 2; rows whose task lookup throws are deleted from sTable
    ''' by sFldPK.
    ''' </summary>
    Public Sub PopulateTasksList(ByRef lst As ListView, ByVal sSQL As String, _
                                    ByVal sFldID As String, ByVal sTable As String, _
                                    ByVal sFldPK As String)
        If Not BegProcess(ciProcTasksList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL)
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer, oid As Integer
            Dim itm As ListViewItem
            Dim sDelSql As String
            Dim sFields(2) As String
            Dim tsk As InTheHand.PocketOutlook.Task
            While Not rs.EOF
                If ShouldProcessStop(ciProcTasksList) Then Exit While
                If Not IsDBNull(rs.Fields(sFldID).Value) Then
                    oid = CInt(rs.Fields(sFldID).Value)
                Else
                    oid = 0
                End If
                tsk = Nothing
                Try
                    tsk = CType(pOLA.GetItemFromOid(oid, InTheHand.PocketOutlook.ItemType.Task), InTheHand.PocketOutlook.Task)
                    icon_index = GetTaskIcon(tsk)

                    If IsDateOk(tsk.StartDate) Then
                        sFields(1) = GetGeneralDate(tsk.StartDate, True)
                    Else
                        sFields(1) = ""
                    End If

                    If IsDateOk(tsk.DueDate) Then
                        sFields(2) = GetGeneralDate(tsk.DueDate, True)
                    Else
                        sFields(2) = ""
                    End If
                    itm = NewListViewItem(CStr(oid), GetTaskName(tsk), icon_index, sFields)
                    lst.Items.Add(itm)
                    Application.DoEvents()
                Catch excep As Exception
                    MsgBox("Error finding task " & CStr(oid) & ": " & excep.Message)
                    sDelSql = "DELETE FROM " & sTable & " WHERE " & sFldPK & "=" & CStr(CInt(rs.Fields(sFldPK).Value))
                    AdoUpdate(sDelSql)
                Finally
                    If Not tsk Is Nothing Then tsk.Dispose()
                    tsk = Nothing
                End Try
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing
        Catch excep As Exception
            MsgBox("Error populating tasks list: " & excep.Message)
        Finally
            EndProcess(ciProcTasksList)
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup-and-delete pattern for contacts: the first name is the item text, last name and
    ''' company fill columns 1 and 2, and every entry gets the person icon.
    ''' </summary>
    Public Sub PopulateContactsList(ByRef lst As ListView, ByVal sSQL As String, _
                                        ByVal sFldID As String, ByVal sTable As String, _
                                        ByVal sFldPK As String)
        If Not BegProcess(ciProcContactsList) Then Exit Sub
        Try
            lst.Items.Clear()
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelect(sSQL)
            If rs Is Nothing Then Exit Sub
            Dim icon_index As Integer, oid As Integer
            Dim itm As ListViewItem
            Dim sDelSql As String
            Dim sFields(2) As String
            Dim cnt As InTheHand.PocketOutlook.Contact
            While Not rs.EOF
                If ShouldProcessStop(ciProcContactsList) Then Exit While
                If Not IsDBNull(rs.Fields(sFldID).Value) Then
                    oid = CInt(rs.Fields(sFldID).Value)
                Else
                    oid = 0
                End If
                cnt = Nothing
                Try
                    cnt = CType(pOLA.GetItemFromOid(oid, InTheHand.PocketOutlook.ItemType.Contact), InTheHand.PocketOutlook.Contact)
                    icon_index = ciIconTypePerson
                    sFields(1) = cnt.LastName
                    sFields(2) = cnt.CompanyName

                    itm = NewListViewItem(CStr(oid), cnt.FirstName, icon_index, sFields)
                    lst.Items.Add(itm)
                    Application.DoEvents()
                Catch excep As Exception
                    MsgBox("Error finding contact " & CStr(oid) & ": " & excep.Message)
                    sDelSql = "DELETE FROM " & sTable & " WHERE " & sFldPK & "=" & CStr(CInt(rs.Fields(sFldPK).Value))
                    AdoUpdate(sDelSql)
                Finally
                    If Not cnt Is Nothing Then cnt.Dispose()
                    cnt = Nothing
                End Try
                rs.MoveNext()
            End While
            itm = Nothing
            sFields = Nothing
            rs.Close()
            rs = Nothing
        Catch excep As Exception
            MsgBox("Error populating contacts list: " & excep.Message)
        Finally
            EndProcess(ciProcContactsList)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the Outlook contacts belonging to sCompanyName, queried from the contact store rather
    ''' than from the database, so no table rows are deleted here.
    ''' </summary>
    Public Sub PopulateEmployeesList(ByRef lst As ListView, ByVal sCompanyName As String)
        Dim icon_index As Integer
        Dim itm As ListViewItem
        Dim cnt As InTheHand.PocketOutlook.Contact
        Dim col As InTheHand.PocketOutlook.OutlookItemCollection
        Dim sFilter As String
        Dim sQuote As String
        Dim sFields() As String
        If Not BegProcess(ciProcEmployeesList) Then Exit Sub
        ' Set after BegProcess so the Finally block can test col even when Restrict was never
        ' reached.
        col = Nothing
        cnt = Nothing
        Try
            lst.Items.Clear()
            sQuote = Chr(34)
            ' Matches contacts whose company equals sCompanyName but whose FileAs differs, which
            ' leaves out a contact filed under the company name itself; for company Q the filter
            ' is [CompanyName] = "Q" And [FileAs] <> "Q". The name sits between double quotes as
            ' given, so it must not contain a double quote.
            sFilter = "[CompanyName] = " & sQuote & sCompanyName & sQuote _
                        & " And [FileAs] <> " & sQuote & sCompanyName & sQuote
            col = pOLA.Contacts.Items.Restrict(sFilter)
            sFields = New String(2) {}
            ' Each contact read here is disposed once its row is added. The collection is released
            ' in the Finally block.
            For Each cnt In col
                If ShouldProcessStop(ciProcEmployeesList) Then Exit For
                icon_index = ciIconTypePerson
                sFields(1) = cnt.LastName
                sFields(2) = cnt.CompanyName
                ' Here the id comes from the contact's own Oid rather than from a database field.
                itm = NewListViewItem(CStr(cnt.Oid), cnt.FirstName, icon_index, sFields)
                lst.Items.Add(itm)
                cnt.Dispose()
                Application.DoEvents()
            Next
            itm = Nothing
            sFields = Nothing
        Catch excep As Exception
            MsgBox("Error populating employees list: " & excep.Message)
        Finally
            If Not col Is Nothing Then col.Dispose()
            col = Nothing
            EndProcess(ciProcEmployeesList)
        End Try
    End Sub
End Module
