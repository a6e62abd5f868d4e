''' <summary>
''' Writes the chosen contacts, appointments and tasks from pOLA, plus rows linked to them in
''' database tables, into one UTF-8 XML file. ExportAllBimData is the entry point: it stores the
''' three selection flags in module fields, creates the file and writes the root element, then runs
''' the contact, appointment and task exporters in that order. Each exporter writes one element per
''' item holding its attributes, a basic section of name/value data elements and, on request, a
''' links section. The link writers read the module flags, so links to a kind are written only when
''' that kind is exported too. Indentation lives in the shared iIndent, so every method that opens
''' an element raises it and lowers it again before writing its closing tag.
''' </summary>
Module modExport
    ''' <summary>
    ''' These three flags are overwritten on every ExportAllBimData call and then read by the link
    ''' writers, so they only mean something during an export.
    ''' </summary>
    Private bContacts As Boolean = False
    Private bApps As Boolean = False
    Private bTasks As Boolean = False

    ''' <summary>
    ''' Current number of leading spaces. Every opened element adds iIndentStep and every closing
    ''' tag subtracts it, so a run that finishes normally ends back at zero.
    ''' </summary>
    Private iIndent As Integer = 0
    Private iIndentStep As Integer = 2

    ''' <summary>
    ''' The ampersand is replaced before &lt; and &gt;, so the ampersands of the entities added for
    ''' those two characters are not escaped a second time. Apostrophes are kept, which works
    ''' because GetAttrStr always wraps the value in double quotes.
    ''' </summary>
    Private Function EXmlVal(ByVal s As String) As String
        ' Double quotes are dropped so a value can't end its attribute early, &, < and > become
        ' their entities, and each CRLF becomes the four characters \r\n so every element stays on
        ' one line. For example, a"b, CRLF, c becomes ab\r\nc, and R<D becomes R&lt;D.
        Return s.Replace(Chr(34), "").Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbCrLf, "\r\n")
    End Function

    ''' <summary>
    ''' Builds name="value" followed by one trailing space so results can be joined directly. An
    ''' empty value yields an empty string, which drops the attribute entirely. For example, ("oid",
    ''' "12") gives oid="12" plus a space, and ("note", "") gives nothing.
    ''' </summary>
    Private Function GetAttrStr(ByVal sAttrName As String, ByVal sAttrValue As String) As String
        If Len(sAttrValue) = 0 Then Return ""

        Dim sAttr As New System.Text.StringBuilder
        sAttr.Append(sAttrName).Append("=""").Append(EXmlVal(sAttrValue)).Append(""" ")

        Return sAttr.ToString
    End Function

    ''' <summary>
    ''' Turns the shared iIndent into that many spaces, so at depth 4 each line starts with four
    ''' spaces.
    ''' </summary>
    Private Function GetIndentStr() As String
        If iIndent = 0 Then Return ""
        Return New String(" "c, iIndent)
    End Function

    ''' <summary>
    ''' Writes nothing at all for an empty value, so unset fields leave no data element. Because
    ''' GetAttrStr adds a trailing space, the line ends with a space before the closing slash.
    ''' </summary>
    Private Sub WriteDataPair(ByRef sout As IO.StreamWriter, ByVal sName As String, ByVal sValue As String)

        If Len(sValue) = 0 Then Return

        Dim sAttr As String = GetAttrStr("name", sName) & GetAttrStr("value", sValue)
        sout.WriteLine(GetIndentStr() & "<data " & sAttr & "/>")
    End Sub

    ''' <summary>
    ''' Same as the other overload, but appends sAttrs after name and value. The caller passes text
    ''' already built from GetAttrStr calls, or an empty string.
    ''' </summary>
    Private Sub WriteDataPair(ByRef sout As IO.StreamWriter, ByVal sName As String, ByVal sValue As String, ByVal sAttrs As String)

        If Len(sValue) = 0 Then Return

        Dim sAttr As String = GetAttrStr("name", sName) & GetAttrStr("value", sValue)
        sout.WriteLine(GetIndentStr() & "<data " & sAttr & sAttrs & "/>")
    End Sub

    ''' <summary>
    ''' The link flags are passed straight to the per-kind exporters and are not kept in module
    ''' fields, unlike the three selection flags.
    ''' </summary>
    Public Sub ExportAllBimData(ByVal sFileName As String, ByVal b_Contacts As Boolean, ByVal bCLinks As Boolean, _
        ByVal b_Apps As Boolean, ByVal bALinks As Boolean, ByVal b_Tasks As Boolean, ByVal bTLinks As Boolean, _
        ByRef pBar As System.Windows.Forms.ProgressBar, ByRef lbl As System.Windows.Forms.Label)
        bContacts = b_Contacts
        bApps = b_Apps
        bTasks = b_Tasks

        ' When nothing is selected, the method returns before the file is created, so an existing
        ' file of that name is left untouched.
        If Not bContacts And Not bApps And Not bTasks Then Exit Sub

        Dim afs As IO.FileStream = Nothing
        Dim sout As IO.StreamWriter = Nothing
        Try
            ' FileMode.Create replaces any existing file, so a failed run leaves a truncated or
            ' partial file behind.
            afs = New IO.FileStream(sFileName, IO.FileMode.Create)
            sout = New IO.StreamWriter(afs, System.Text.Encoding.UTF8)
            sout.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
            sout.WriteLine()

            ' An export that failed partway left its indent behind, so each one starts from none.
            iIndent = 0
            'write header
            Dim sAttrs As String = GetAttrStr("contacts", IIf(bContacts, "t", "f")) & GetAttrStr("appointments", IIf(bApps, "t", "f")) & GetAttrStr("tasks", IIf(bTasks, "t", "f"))
            ' Every flag maps to "t" or "f", so all three root attributes are always present. For
            ' example, exporting contacts and tasks only gives contacts="t" appointments="f"
            ' tasks="t".
            sout.WriteLine(GetIndentStr() & "<root " & sAttrs & ">")
            iIndent += iIndentStep


            ' The order fixes the order of sections in the file, and each exporter resets the
            ' shared progress bar and label for its own kind.
            If bContacts Then ExportContactsData(sout, pBar, lbl, bCLinks)
            If bApps Then ExportAppointsData(sout, pBar, lbl, bALinks)
            If bTasks Then ExportTasksData(sout, pBar, lbl, bTLinks)

            iIndent -= iIndentStep
            sout.WriteLine(GetIndentStr() & "</root>")

            ' Clearing both references after a successful close leaves the Finally block nothing
            ' to do. On failure, Finally flushes the writer and closes the stream instead.
            sout.Flush() : sout = Nothing
            afs.Flush() : afs.Close() : afs = Nothing

            MsgBox("All BIM data successfully exported to '" & sFileName & "'")
        Catch ex As Exception
            ' The error is only shown in a message box and not rethrown, so the caller cannot tell
            ' whether the export succeeded.
            MsgBox("Error exporting BIM data: " & ex.Message)
        Finally
            If sout IsNot Nothing Then sout.Flush()

            If afs IsNot Nothing Then
                afs.Flush() : afs.Close()
            End If
        End Try
    End Sub

    Private Sub ExportContactsData(ByRef sout As IO.StreamWriter, ByRef pBar As System.Windows.Forms.ProgressBar, ByRef lbl As System.Windows.Forms.Label, ByVal bLinks As Boolean)
        ' An empty collection writes no contacts element at all, even though the root marks
        ' contacts as "t".
        If pOLA.Contacts.Items.Count = 0 Then Exit Sub

        ' The count attribute is built directly rather than through GetAttrStr, so it is written
        ' even when it is zero.
        sout.WriteLine(GetIndentStr() & "<contacts count=" & Chr(34) & pOLA.Contacts.Items.Count & Chr(34) & ">")
        lbl.Text = "Exporting contacts..." : Application.DoEvents()
        ' The bar's maximum is the item count and its value steps by one per item, so it is full
        ' when the loop ends. DoEvents lets the label repaint during the long loop.
        pBar.Minimum = 0 : pBar.Maximum = pOLA.Contacts.Items.Count : pBar.Value = 0

        iIndent += iIndentStep
        Dim nCount As Integer = 0
        For Each pItem As InTheHand.PocketOutlook.Contact In pOLA.Contacts.Items
            With pItem '+++
                ' Empty name or company fields drop their attributes, so a contact with only a
                ' last name yields just oid and lastName.
                Dim sAttrs As String = GetAttrStr("oid", .Oid) & GetAttrStr("firstName", .FirstName) & _
                    GetAttrStr("lastName", .LastName) & GetAttrStr("companyName", .CompanyName) & _
                    GetAttrStr("fileAs", .FileAs)
                sout.WriteLine(GetIndentStr() & "<contact " & sAttrs & ">")
            End With '---

            'export basic data
            ExportContactBasicData(sout, pItem)

            'write custom data
            ExportContactCustomData(sout, pItem)

            ' Links are looked up by the contact's Oid, the same value written in its oid
            ' attribute.
            If bLinks Then ExportContactLinks(sout, pItem.Oid)

            sout.WriteLine(GetIndentStr() & "</contact>")

            nCount += 1 : pBar.Value = nCount
        Next
        iIndent -= iIndentStep

        sout.WriteLine(GetIndentStr() & "</contacts>")
        lbl.Text = "All contacts successfully exported!" : Application.DoEvents()
    End Sub

    Private Sub ExportAppointsData(ByRef sout As IO.StreamWriter, ByRef pBar As System.Windows.Forms.ProgressBar, ByRef lbl As System.Windows.Forms.Label, ByVal bLinks As Boolean)
        If pOLA.Calendar.Items.Count = 0 Then Exit Sub

        sout.WriteLine(GetIndentStr() & "<appointments count=" & Chr(34) & pOLA.Calendar.Items.Count & Chr(34) & ">")
        lbl.Text = "Exporting appointments..." : Application.DoEvents()
        pBar.Minimum = 0 : pBar.Maximum = pOLA.Calendar.Items.Count : pBar.Value = 0

        iIndent += iIndentStep
        Dim nCount As Integer = 0
        ' Each appointment gets its opening element, a basic section and optional links. Unlike
        ' contacts, there is no custom section.
        For Each pItem As InTheHand.PocketOutlook.Appointment In pOLA.Calendar.Items
            With pItem '+++
                ' A date equal to the #12:00:00 AM# literal, the default Date value, counts as
                ' unset. It becomes an empty string and so drops the attribute. Other dates use a
                ' 24-hour year-month-day time format.
                Dim sAttrs As String = GetAttrStr("oid", .Oid) & GetAttrStr("subject", .Subject) & _
                    GetAttrStr("starts", IIf(.Start <> #12:00:00 AM#, Format(.Start, "yyyy-MM-dd HH:mm:ss"), "")) & _
                    GetAttrStr("ends", IIf(.End <> #12:00:00 AM#, Format(.End, "yyyy-MM-dd HH:mm:ss"), ""))
                sout.WriteLine(GetIndentStr() & "<appointment " & sAttrs & ">")
            End With '---

            'export basic data
            ExportAppointBasicData(sout, pItem)

            If bLinks Then ExportAppointLinks(sout, pItem.Oid)

            sout.WriteLine(GetIndentStr() & "</appointment>")

            nCount += 1 : pBar.Value = nCount
        Next
        iIndent -= iIndentStep

        sout.WriteLine(GetIndentStr() & "</appointments>")
        lbl.Text = "All appointments successfully exported!" : Application.DoEvents()
    End Sub

    Private Sub ExportTasksData(ByRef sout As IO.StreamWriter, ByRef pBar As System.Windows.Forms.ProgressBar, ByRef lbl As System.Windows.Forms.Label, ByVal bLinks As Boolean)
        If pOLA.Tasks.Items.Count = 0 Then Exit Sub

        sout.WriteLine(GetIndentStr() & "<tasks count=" & Chr(34) & pOLA.Tasks.Items.Count & Chr(34) & ">")
        lbl.Text = "Exporting tasks..." : Application.DoEvents()
        pBar.Minimum = 0 : pBar.Maximum = pOLA.Tasks.Items.Count : pBar.Value = 0

        iIndent += iIndentStep
        Dim nCount As Integer = 0
        For Each pItem As InTheHand.PocketOutlook.Task In pOLA.Tasks.Items
            With pItem '+++
                ' Task dates are written without a time part, and the default Date value again
                ' omits the attribute.
                Dim sAttrs As String = GetAttrStr("oid", .Oid) & GetAttrStr("subject", .Subject) & _
                    GetAttrStr("startDate", IIf(.StartDate <> #12:00:00 AM#, Format(.StartDate, "yyyy-MM-dd"), "")) & _
                    GetAttrStr("dueDate", IIf(.DueDate <> #12:00:00 AM#, Format(.DueDate, "yyyy-MM-dd"), ""))
                sout.WriteLine(GetIndentStr() & "<task " & sAttrs & ">")
            End With '---

            'export basic data
            ExportTaskBasicData(sout, pItem)

            If bLinks Then ExportTaskLinks(sout, pItem.Oid)

            sout.WriteLine(GetIndentStr() & "</task>")

            nCount += 1 : pBar.Value = nCount
        Next
        iIndent -= iIndentStep

        sout.WriteLine(GetIndentStr() & "</tasks>")
        lbl.Text = "All tasks successfully exported!" : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The basic element is always written, even when every field is empty. Each field is skipped
    ''' individually by WriteDataPair, so only filled fields appear.
    ''' </summary>
    Private Sub ExportContactBasicData(ByRef sout As IO.StreamWriter, ByRef pItem As InTheHand.PocketOutlook.Contact)
        sout.WriteLine(GetIndentStr() & "<basic>")
        iIndent += iIndentStep

        With pItem
            ' Dates equal to the default Date become empty and are therefore skipped. Other dates
            ' are written as year-month-day only.
            WriteDataPair(sout, "Anniversary", IIf(.Anniversary <> #12:00:00 AM#, Format(.Anniversary, "yyyy-MM-dd"), ""))
            WriteDataPair(sout, "AssistantName", .AssistantName)
            WriteDataPair(sout, "AssistantTelephoneNumber", .AssistantTelephoneNumber)
            WriteDataPair(sout, "Birthday", IIf(.Birthday <> #12:00:00 AM#, Format(.Birthday, "yyyy-MM-dd"), ""))
            WriteDataPair(sout, "Body", GetBodyNote(pItem))
            WriteDataPair(sout, "Business2TelephoneNumber", .Business2TelephoneNumber)
            WriteDataPair(sout, "BusinessAddressCity", .BusinessAddressCity)
            WriteDataPair(sout, "BusinessAddressCountry", .BusinessAddressCountry)
            WriteDataPair(sout, "BusinessAddressPostalCode", .BusinessAddressPostalCode)
            WriteDataPair(sout, "BusinessAddressState", .BusinessAddressState)
            WriteDataPair(sout, "BusinessAddressStreet", .BusinessAddressStreet)
            WriteDataPair(sout, "BusinessFaxNumber", .BusinessFaxNumber)
            WriteDataPair(sout, "BusinessTelephoneNumber", .BusinessTelephoneNumber)
            WriteDataPair(sout, "CarTelephoneNumber", .CarTelephoneNumber)
            WriteDataPair(sout, "Categories", .Categories)
            WriteDataPair(sout, "Children", .Children)
            WriteDataPair(sout, "Department", .Department)
            WriteDataPair(sout, "Email1Address", .Email1Address)
            WriteDataPair(sout, "Email2Address", .Email2Address)
            WriteDataPair(sout, "Email3Address", .Email3Address)
            WriteDataPair(sout, "Home2TelephoneNumber", .Home2TelephoneNumber)
            WriteDataPair(sout, "HomeAddressCity", .HomeAddressCity)
            WriteDataPair(sout, "HomeAddressCountry", .HomeAddressCountry)
            WriteDataPair(sout, "HomeAddressPostalCode", .HomeAddressPostalCode)
            WriteDataPair(sout, "HomeAddressState", .HomeAddressState)
            WriteDataPair(sout, "HomeAddressStreet", .HomeAddressStreet)
            WriteDataPair(sout, "HomeFaxNumber", .HomeFaxNumber)
            WriteDataPair(sout, "HomeTelephoneNumber", .HomeTelephoneNumber)
            WriteDataPair(sout, "JobTitle", .JobTitle)
            WriteDataPair(sout, "MiddleName", .MiddleName)
            WriteDataPair(sout, "MobileTelephoneNumber", .MobileTelephoneNumber)
            WriteDataPair(sout, "OfficeLocation", .OfficeLocation)
            WriteDataPair(sout, "OtherAddressCity", .OtherAddressCity)
            WriteDataPair(sout, "OtherAddressCountry", .OtherAddressCountry)
            WriteDataPair(sout, "OtherAddressPostalCode", .OtherAddressPostalCode)
            WriteDataPair(sout, "OtherAddressState", .OtherAddressState)
            WriteDataPair(sout, "OtherAddressStreet", .OtherAddressStreet)
            WriteDataPair(sout, "PagerNumber", .PagerNumber)
            WriteDataPair(sout, "RadioTelephoneNumber", .RadioTelephoneNumber)
            WriteDataPair(sout, "Spouse", .Spouse)
            WriteDataPair(sout, "Suffix", .Suffix)
            WriteDataPair(sout, "Title", .Title)
            WriteDataPair(sout, "WebPage", .WebPage)
            WriteDataPair(sout, "YomiCompanyName", .YomiCompanyName)
            WriteDataPair(sout, "YomiFirstName", .YomiFirstName)
            WriteDataPair(sout, "YomiLastName", .YomiLastName)
        End With

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</basic>")
    End Sub

    Private Sub ExportContactCustomData(ByRef sout As IO.StreamWriter, ByRef pItem As InTheHand.PocketOutlook.Contact)
        ' The keys are sorted so custom fields come out in a stable alphabetical order. If there
        ' are no keys, no custom element is written.
        Dim ht As Hashtable = GetBodyCustomData(pItem)

        Dim aKeys As New ArrayList(ht.Keys) : aKeys.Sort()
        If aKeys.Count = 0 Then Exit Sub

        sout.WriteLine(GetIndentStr() & "<custom>")
        iIndent += iIndentStep
        For Each sCol As String In aKeys
            Dim s As String = ""
            ' The key "Group" is written as a plain name/value pair without a metadata query.
            ' Every other key is looked up in CONTACT_PROFILES.
            If sCol <> "Group" Then     'i.e. custom field

                'get custom field meta-data
                Dim sSel As String = "select * from CONTACT_PROFILES where CP_CONTACT_ID = " & pItem.Oid & " and CP_NAME = '" & sCol.Replace("'", "''") & "'"
                Dim rst As InTheHand.Data.Adoce.Recordset
                rst = AdoSelect(sSel)

                ' Only the first matching row is read. When no row matches, s stays empty and the
                ' data element carries just name and value.
                If Not rst.EOF Then
                    Dim nFldType As Integer = NullVal(rst.Fields("CP_TYPE").Value, 1), sFldFormat As String = NullVal(rst.Fields("CP_FORMAT").Value, ""), nImportance As Integer = NullVal(rst.Fields("CP_IMPORTANCE").Value, ciImpNormal), nFlagURL As Integer = NullVal(rst.Fields("CP_URL").Value, 0), nFlagCfg As Integer = NullVal(rst.Fields("CP_FLAGS").Value, 0)
                    ' The numeric values are converted to strings, so even a zero becomes "0" and
                    ' the attribute is still written. Only an empty format string drops its
                    ' attribute.
                    s = GetAttrStr("type", nFldType) & GetAttrStr("format", sFldFormat) & GetAttrStr("imp", nImportance) & GetAttrStr("url", nFlagURL) & GetAttrStr("flags", nFlagCfg)
                End If

                rst.Close() : rst = Nothing
            End If

            ' If the custom value is empty, nothing is written, even when its metadata was found.
            WriteDataPair(sout, sCol, ht(sCol), s)
        Next

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</custom>")
    End Sub

    Private Sub ExportContactLinks(ByRef sout As IO.StreamWriter, ByVal iOID As Integer)
        ' The links element is always written when this runs, even when every sub-list turns out
        ' empty.
        sout.WriteLine(GetIndentStr() & "<links>")
        iIndent += iIndentStep

        ' The same writer serves the appointment and task link tables. Only the table and column
        ' names differ, and the oid attribute carries the appointment or task id.
        If bApps Then ExportContactAppoints(sout, "apps", iOID, "APPOINTS_CONTACTS", "AC_CONTACT_ID", "AC_APPOINT_ID", "AC_NOTE", "AC_ROLE", "AC_STATUS", "AC_ID")
        If bTasks Then ExportContactAppoints(sout, "tasks", iOID, "TASKS_CONTACTS", "TC_CONTACT_ID", "TC_TASK_ID", "TC_NOTE", "TC_ROLE", "TC_STATUS", "TC_ID")
        If bContacts Then ExportContactContacts(sout, "contacts", iOID, "CONTACTS_CONTACTS", "CC_CONTACT_ID", "CC_CONTACT2_ID", "CC_NOTE", "CC_ID")
        ' An empty column name tells ExportContactNotes to skip that attribute. Notes and docs
        ' have no open flag, and docs have no subject.
        ExportContactNotes(sout, "notes", iOID, "CONTACT_NOTES", "CN_CONTACT_ID", "CN_SUBJECT", "CN_FILE", "CN_NOTE", "CN_DATE", "", "CN_ID")
        ExportContactNotes(sout, "calls", iOID, "CONTACT_CALLS", "CC_CONTACT_ID", "CC_SUBJECT", "CC_FILE", "CC_DETAILS", "CC_DATE", "CC_OPEN", "CC_ID")
        ExportContactNotes(sout, "docs", iOID, "CONTACT_DOCS", "CD_CONTACT_ID", "", "CD_URL", "CD_DESC", "CD_DATE", "", "CD_ID")

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</links>")
    End Sub

    ''' <summary>
    ''' Generic writer for a link table. It selects the rows whose sContactField equals iOID and
    ''' writes one data element per row, with oid taken from sAppField. Callers swap the two column
    ''' names to read the same table from the other side.
    ''' </summary>
    Private Sub ExportContactAppoints(ByRef sout As IO.StreamWriter, ByVal sXmlTag As String, ByVal iOID As Integer, ByVal sTable As String, ByVal sContactField As String, ByVal sAppField As String, ByVal sNoteField As String, ByVal sRoleField As String, ByVal sStatusField As String, ByVal sIDField As String)
        Dim sSel As String = "select * from " & sTable & " where " & sContactField & " = " & iOID

        Dim rst As InTheHand.Data.Adoce.Recordset
        rst = AdoSelect(sSel)
        ' No matching rows means no element for this tag at all.
        If rst.EOF Then rst.Close() : Exit Sub

        sout.WriteLine(GetIndentStr() & "<" & sXmlTag & ">")
        iIndent += iIndentStep

        Do While Not rst.EOF
            Dim nAppointOID As Integer = NullVal(rst.Fields(sAppField).Value, 0)
            ' Null columns fall back to defaults: 0 for ids, an empty note, and 1 for role and
            ' status. The defaults that are non-empty are always written.
            Dim sNote As String = NullVal(rst.Fields(sNoteField).Value, ""), nRole As Integer = NullVal(rst.Fields(sRoleField).Value, 1), nStatus As Integer = NullVal(rst.Fields(sStatusField).Value, 1)
            Dim nID As Integer = NullVal(rst.Fields(sIDField).Value, 0)

            Dim sAttrs As String = GetAttrStr("oid", nAppointOID) & GetAttrStr("note", sNote) & GetAttrStr("role", nRole) & GetAttrStr("status", nStatus) & GetAttrStr("id", nID)
            sout.WriteLine(GetIndentStr() & "<data " & sAttrs & " />")

            rst.MoveNext()
        Loop
        rst.Close() : rst = Nothing

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</" & sXmlTag & ">")

    End Sub

    Private Sub ExportContactContacts(ByRef sout As IO.StreamWriter, ByVal sXmlTag As String, ByVal iOID As Integer, ByVal sTable As String, ByVal sContactField As String, ByVal sContact2Field As String, ByVal sNoteField As String, ByVal sIDField As String)
        ' Only rows where this contact sits in sContactField are read. A link stored with this
        ' contact in sContact2Field appears only under the other contact.
        Dim sSel As String = "select * from " & sTable & " where " & sContactField & " = " & iOID

        Dim rst As InTheHand.Data.Adoce.Recordset
        rst = AdoSelect(sSel)
        If rst.EOF Then rst.Close() : Exit Sub

        sout.WriteLine(GetIndentStr() & "<" & sXmlTag & ">")
        iIndent += iIndentStep

        Do While Not rst.EOF
            Dim nContactOID As Integer = NullVal(rst.Fields(sContact2Field).Value, 0)
            Dim sNote As String = NullVal(rst.Fields(sNoteField).Value, "")
            Dim nID As Integer = NullVal(rst.Fields(sIDField).Value, 0)

            Dim sAttrs As String = GetAttrStr("oid", nContactOID) & GetAttrStr("note", sNote) & GetAttrStr("id", nID)
            sout.WriteLine(GetIndentStr() & "<data " & sAttrs & " />")

            rst.MoveNext()
        Loop
        rst.Close() : rst = Nothing

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</" & sXmlTag & ">")

    End Sub

    ''' <summary>
    ''' Shared by the notes, calls and docs tables of all three item kinds. An empty sSubjectField
    ''' or sOpenField means that table has no such column, and the attribute is left out.
    ''' </summary>
    Private Sub ExportContactNotes(ByRef sout As IO.StreamWriter, ByVal sXmlTag As String, ByVal iOID As Integer, ByVal sTable As String, ByVal sContactField As String, ByVal sSubjectField As String, ByVal sFileField As String, ByVal sNoteField As String, ByVal sDateField As String, ByVal sOpenField As String, ByVal sIDField As String)
        Dim sSel As String = "select * from " & sTable & " where " & sContactField & " = " & iOID

        Dim rst As InTheHand.Data.Adoce.Recordset
        rst = AdoSelect(sSel)
        If rst.EOF Then rst.Close() : Exit Sub

        sout.WriteLine(GetIndentStr() & "<" & sXmlTag & ">")
        iIndent += iIndentStep

        Do While Not rst.EOF
            Dim sSubject As String = "" : If Len(sSubjectField) > 0 Then sSubject = NullVal(rst.Fields(sSubjectField).Value, "")
            Dim sFile As String = NullVal(rst.Fields(sFileField).Value, ""), sNote As String = NullVal(rst.Fields(sNoteField).Value, "")
            ' A null date falls back to the default Date. Unlike item dates, it is formatted
            ' anyway, so the date attribute is always written.
            Dim dDate As Date = NullVal(rst.Fields(sDateField).Value, #12:00:00 AM#), sDateUS As String = Format(dDate, "yyyy-MM-dd HH:mm:ss")
            ' In this single-line form the Else belongs to the inner If. So sOpen stays empty when
            ' the table has no open column, and a null open value counts as true and gives "t".
            Dim sOpen As String = "" : If Len(sOpenField) > 0 Then If NullVal(rst.Fields(sOpenField).Value, True) Then sOpen = "t" Else sOpen = "f"
            Dim nID As Integer = NullVal(rst.Fields(sIDField).Value, 0)

            Dim sAttrs As String = GetAttrStr("subject", sSubject) & GetAttrStr("file", sFile) & GetAttrStr("note", sNote) & GetAttrStr("date", sDateUS) & GetAttrStr("open", sOpen) & GetAttrStr("id", nID)
            sout.WriteLine(GetIndentStr() & "<data " & sAttrs & " />")

            rst.MoveNext()
        Loop
        rst.Close() : rst = Nothing

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</" & sXmlTag & ">")

    End Sub

    Private Sub ExportAppointBasicData(ByRef sout As IO.StreamWriter, ByRef pItem As InTheHand.PocketOutlook.Appointment)
        sout.WriteLine(GetIndentStr() & "<basic>")
        iIndent += iIndentStep

        With pItem
            ' Boolean fields are written as "t" or "f", so they are never empty and always appear.
            WriteDataPair(sout, "AllDayEvent", IIf(.AllDayEvent = True, "t", "f"))
            WriteDataPair(sout, "Body", .Body)
            WriteDataPair(sout, "BusyStatus", .BusyStatus)
            WriteDataPair(sout, "Categories", .Categories)
            ' The duration is written as a tick count, where one tick is 100 nanoseconds. A
            ' 30-minute duration, for example, is written as 18000000000.
            WriteDataPair(sout, "Duration", .Duration.Ticks)
            WriteDataPair(sout, "IsRecurring", IIf(.IsRecurring = True, "t", "f"))
            WriteDataPair(sout, "Location", .Location)
            WriteDataPair(sout, "MeetingStatus", .MeetingStatus)

            ' Recipients are written only when the list is not empty. iIndent is not raised here,
            ' so the recipient lines share the indent of their enclosing tag. Readers must match
            ' the tag name exactly as spelled.
            If .Recipients.Count > 0 Then
                sout.WriteLine(GetIndentStr() & "<recepients>")
                For Each pRec As InTheHand.PocketOutlook.Recipient In .Recipients
                    Dim sAttrs As String = GetAttrStr("name", pRec.Name) & GetAttrStr("address", pRec.Address)
                    sout.WriteLine(GetIndentStr() & "<data " & sAttrs & " />")
                Next
                sout.WriteLine(GetIndentStr() & "</recepients>")
            End If

            ' The recurrence element sits inside basic, between the recipients and the reminder
            ' fields. True marks it as an appointment pattern, so the time-of-day fields are
            ' included.
            If .IsRecurring Then ExportRecurrencePattern(sout, .RecurrencePattern, True)


            ' The reminder lead time is written as ticks, like Duration.
            WriteDataPair(sout, "ReminderMinutesBeforeStart", .ReminderMinutesBeforeStart.Ticks)
            WriteDataPair(sout, "ReminderOptions", .ReminderOptions)
            WriteDataPair(sout, "ReminderSet", IIf(.ReminderSet = True, "t", "f"))
            WriteDataPair(sout, "ReminderSoundFile", .ReminderSoundFile)
            WriteDataPair(sout, "Sensitivity", .Sensitivity)
        End With

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</basic>")
    End Sub

    Private Sub ExportTaskBasicData(ByRef sout As IO.StreamWriter, ByRef pItem As InTheHand.PocketOutlook.Task)
        sout.WriteLine(GetIndentStr() & "<basic>")
        iIndent += iIndentStep

        With pItem
            WriteDataPair(sout, "Body", .Body)
            WriteDataPair(sout, "Categories", .Categories)
            WriteDataPair(sout, "Complete", IIf(.Complete = True, "t", "f"))
            WriteDataPair(sout, "DateCompleted", IIf(.DateCompleted <> #12:00:00 AM#, Format(.DateCompleted, "yyyy-MM-dd"), ""))
            WriteDataPair(sout, "Importance", .Importance)
            WriteDataPair(sout, "IsRecurring", IIf(.IsRecurring = True, "t", "f"))
            ' False leaves out the pattern's duration and start and end times, which are written
            ' only for appointments.
            If .IsRecurring Then ExportRecurrencePattern(sout, .RecurrencePattern, False)
            WriteDataPair(sout, "ReminderOptions", .ReminderOptions)
            WriteDataPair(sout, "ReminderSet", IIf(.ReminderSet = True, "t", "f"))
            WriteDataPair(sout, "ReminderSoundFile", .ReminderSoundFile)
            WriteDataPair(sout, "ReminderTime", IIf(.ReminderTime <> #12:00:00 AM#, Format(.ReminderTime, "yyyy-MM-dd HH:mm:ss"), ""))
            WriteDataPair(sout, "Sensitivity", .Sensitivity)
            WriteDataPair(sout, "TeamTask", IIf(.TeamTask = True, "t", "f"))
        End With

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</basic>")
    End Sub

    ''' <summary>
    ''' Writes only the fields that mean something for the pattern's type. For example, a MonthNth
    ''' pattern writes DayOfWeekMask, Instance and Interval but not DayOfMonth or MonthOfYear.
    ''' Interval is never written for the two yearly types.
    ''' </summary>
    Public Sub ExportRecurrencePattern(ByRef sout As IO.StreamWriter, ByRef recPattern As InTheHand.PocketOutlook.RecurrencePattern, ByVal bRecAppoint As Boolean)
        sout.WriteLine(GetIndentStr() & "<recurrence>")
        iIndent += iIndentStep

        With recPattern
            WriteDataPair(sout, "RecurrenceType", .RecurrenceType)
            If .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Monthly Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Yearly Then _
                WriteDataPair(sout, "DayOfMonth", .DayOfMonth)
            If .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Weekly Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.MonthNth Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.YearNth Then _
                WriteDataPair(sout, "DayOfWeekMask", .DayOfWeekMask)
            If bRecAppoint Then
                WriteDataPair(sout, "Duration", .Duration.Ticks)
                WriteDataPair(sout, "EndTime", IIf(.EndTime <> #12:00:00 AM#, Format(.EndTime, "HH:mm:ss"), ""))
            End If
            If .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.MonthNth Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.YearNth Then _
                WriteDataPair(sout, "Instance", .Instance)
            If .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Daily Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Weekly Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Monthly Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.MonthNth Then _
                WriteDataPair(sout, "Interval", .Interval)
            If .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.Yearly Or .RecurrenceType = InTheHand.PocketOutlook.RecurrenceType.YearNth Then _
                WriteDataPair(sout, "MonthOfYear", .MonthOfYear)
            WriteDataPair(sout, "NoEndDate", IIf(.NoEndDate = True, "t", "f"))
            ' Occurrences is written only when the pattern has an end. The end and start dates
            ' still follow the default-Date rule below.
            If Not .NoEndDate Then WriteDataPair(sout, "Occurrences", .Occurrences)
            WriteDataPair(sout, "PatternEndDate", IIf(.PatternEndDate <> #12:00:00 AM#, Format(.PatternEndDate, "yyyy-MM-dd"), ""))
            WriteDataPair(sout, "PatternStartDate", IIf(.PatternStartDate <> #12:00:00 AM#, Format(.PatternStartDate, "yyyy-MM-dd"), ""))
            If bRecAppoint Then WriteDataPair(sout, "StartTime", IIf(.StartTime <> #12:00:00 AM#, Format(.StartTime, "HH:mm:ss"), ""))
        End With

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</recurrence>")
    End Sub

    Private Sub ExportAppointLinks(ByRef sout As IO.StreamWriter, ByVal iOID As Integer)
        sout.WriteLine(GetIndentStr() & "<links>")
        iIndent += iIndentStep

        ' This reads APPOINTS_CONTACTS with the columns swapped relative to the contact side, so
        ' each oid attribute here holds a contact id.
        If bContacts Then ExportContactAppoints(sout, "contacts", iOID, "APPOINTS_CONTACTS", "AC_APPOINT_ID", "AC_CONTACT_ID", "AC_NOTE", "AC_ROLE", "AC_STATUS", "AC_ID")
        ExportContactNotes(sout, "notes", iOID, "APPOINT_NOTES", "AN_APPOINT_ID", "AN_SUBJECT", "AN_FILE", "AN_NOTE", "AN_DATE", "", "AN_ID")
        ExportContactNotes(sout, "calls", iOID, "APPOINT_CALLS", "AC_APPOINT_ID", "AC_SUBJECT", "AC_FILE", "AC_DETAILS", "AC_DATE", "AC_OPEN", "AC_ID")
        ExportContactNotes(sout, "docs", iOID, "APPOINT_DOCS", "AD_APPOINT_ID", "", "AD_URL", "AD_DESC", "AD_DATE", "", "AD_ID")

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</links>")
    End Sub

    Private Sub ExportTaskLinks(ByRef sout As IO.StreamWriter, ByVal iOID As Integer)
        sout.WriteLine(GetIndentStr() & "<links>")
        iIndent += iIndentStep

        ' This reads TASKS_CONTACTS from the task side with its columns swapped, so each oid
        ' attribute holds a contact id.
        If bContacts Then ExportContactAppoints(sout, "contacts", iOID, "TASKS_CONTACTS", "TC_TASK_ID", "TC_CONTACT_ID", "TC_NOTE", "TC_ROLE", "TC_STATUS", "TC_ID")
        ExportContactNotes(sout, "notes", iOID, "TASK_NOTES", "TN_TASK_ID", "TN_SUBJECT", "TN_FILE", "TN_NOTE", "TN_DATE", "", "TN_ID")
        ExportContactNotes(sout, "calls", iOID, "TASK_CALLS", "TC_TASK_ID", "TC_SUBJECT", "TC_FILE", "TC_DETAILS", "TC_DATE", "TC_OPEN", "TC_ID")
        ExportContactNotes(sout, "docs", iOID, "TASK_DOCS", "TD_TASK_ID", "", "TD_URL", "TD_DESC", "TD_DATE", "", "TD_ID")

        iIndent -= iIndentStep
        sout.WriteLine(GetIndentStr() & "</links>")
    End Sub

End Module
