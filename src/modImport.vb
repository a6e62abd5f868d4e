' Reads an XML export whose root element holds contacts, appointments and tasks sections, and
' merges it into Pocket Outlook items and the database tables that link those items.
' ImportAllBimData opens one XmlTextReader held in a module field and hands each top-level section
' to its import routine. Every routine moves that reader forward only, and it leaves the name of
' the first element it did not use in sElemName for its caller to dispatch next. An item is found
' by OID or by matching key fields, and is created when neither finds it. Properties are then
' filled in, and link rows are added only when no matching row exists. The section flags set at
' the start also decide whether cross links into another section are read.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Xml
Imports System.Windows.Forms
Imports InTheHand.Data.Adoce
Imports InTheHand.PocketOutlook

Module modImport

    ''' <summary>
    ''' Section flags copied from ImportAllBimData's arguments. The link importers read them partway
    ''' through the file, so a link to an appointment or a task is brought in only when that section
    ''' was also chosen.
    ''' </summary>
    Private bContacts As Boolean = False
    Private bApps As Boolean = False
    Private bTasks As Boolean = False
    ''' <summary>
    ''' The single forward-only reader shared by every routine here. It is open only during
    ''' ImportAllBimData and is set back to Nothing in that method's Finally block, so the helpers
    ''' that read attributes work only within that call.
    ''' </summary>
    Private reader As XmlTextReader = Nothing
    ''' <summary>
    ''' Name of the element the reader is on, or "" at the end of input. Each import routine returns
    ''' with it set to the first element it did not use, and the caller dispatches on that name.
    ''' This hand-off takes the place of peeking ahead in the reader.
    ''' </summary>
    Private sElemName As String = ""

    ''' <summary>
    ''' Moves past text, whitespace and end tags to the next start tag and returns its name, or ""
    ''' when Read fails or the end of the file is reached. End tags are passed over, so nesting is
    ''' not tracked: after the last data element of a block, the name returned belongs to whatever
    ''' start tag follows, whether that is a sibling or an element further out.
    ''' </summary>
    Private Function NextXmlElement() As String
        With reader
            Do While Not .EOF
                If .Read Then
                    If .NodeType = XmlNodeType.Element Then
                        Return .Name
                    End If
                Else
                    Return ""
                End If
            Loop
            Return ""
        End With
    End Function

    ''' <summary>
    ''' Works like NextXmlElement but also stops at the first end tag, setting bEndElement and
    ''' returning "". A self-closing data element produces no EndElement node, so in
    ''' "&lt;recurrence&gt;&lt;data/&gt;&lt;data/&gt;&lt;/recurrence&gt;" the first end tag read is
    ''' the container's own. That lets the recipient and recurrence loops stop exactly at the close
    ''' of their element.
    ''' </summary>
    Private Function CheckForEndElement(ByRef bEndElement As Boolean) As String
        bEndElement = False
        With reader
            Do While Not .EOF
                If .Read Then
                    If .NodeType = XmlNodeType.EndElement Then
                        bEndElement = True
                        Return ""
                    End If
                    If .NodeType = XmlNodeType.Element Then
                        Return .Name
                    End If
                Else
                    Return ""
                End If
            Loop
            Return ""
        End With
    End Function

    ''' <summary>
    ''' Passes over the element the reader is on, with all it holds (an unticked, empty or unknown
    ''' section, or unticked links), and leaves the name of the next element in sElemName.
    ''' </summary>
    Private Sub SkipXmlElement()
        ' Skip moves past the current element's end tag. The node it lands on may already be the
        ' next start tag, in which case that name is taken directly. Otherwise, such as when it
        ' lands on whitespace or another end tag, NextXmlElement searches further.
        reader.Skip()
        If reader.NodeType = XmlNodeType.Element Then sElemName = reader.Name Else sElemName = NextXmlElement()
    End Sub

    ''' <summary>
    ''' A missing attribute gives "", so absent and empty attributes read the same.
    ''' </summary>
    Private Function GetStrAttr(ByVal sAttrName As String) As String
        ' GetAttribute gives Nothing for a missing attribute, and Len(Nothing) is 0.
        Dim sVal As String = reader.GetAttribute(sAttrName)
        If Len(sVal) = 0 Then
            GetStrAttr = ""
        Else
            ' The literal four-character sequence backslash, r, backslash, n is turned back into a
            ' real carriage return and line feed, so multi-line values keep their breaks. VB does
            ' not treat "\r\n" as an escape, so the search text is those four characters. For
            ' example, a value of a\r\nb becomes "a", CR, LF, "b".
            GetStrAttr = sVal.Replace("\r\n", Chr(13) + Chr(10))
        End If
    End Function

    ''' <summary>
    ''' A missing or empty attribute gives 0. Text that Integer.Parse rejects becomes an exception
    ''' naming the attribute and the reader's line and column. ImportAllBimData catches it and shows
    ''' it, and that ends the rest of the import.
    ''' </summary>
    Private Function GetIntAttr(ByVal sAttrName As String) As Integer
        Dim sVal As String = reader.GetAttribute(sAttrName)
        If Len(sVal) = 0 Then
            GetIntAttr = 0
        Else
            Try
                GetIntAttr = Integer.Parse(sVal)
            Catch ex As Exception
                Throw New Exception("Integer value expected for attribute '" & sAttrName _
                                    & "', line " & reader.LineNumber _
                                    & ", col " & reader.LinePosition)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Zero and a missing attribute cannot be told apart here, so an explicit "0" also yields the
    ''' default. For example, role="0" with a default of 1 gives 1.
    ''' </summary>
    Private Function GetIntAttr(ByVal sAttrName As String, ByVal iDefValue As Integer) As Integer
        Dim iVal As Integer = GetIntAttr(sAttrName)
        If iVal = 0 Then iVal = iDefValue
        GetIntAttr = iVal
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetIntAttr with Long. It is used for the reminder span, which
    ''' the file carries as a tick count.
    ''' </summary>
    Private Function GetLongAttr(ByVal sAttrName As String) As Long
        Dim sVal As String = reader.GetAttribute(sAttrName)
        If Len(sVal) = 0 Then
            GetLongAttr = 0
        Else
            Try
                GetLongAttr = Long.Parse(sVal)
            Catch ex As Exception
                Throw New Exception("Longint value expected for attribute '" & sAttrName _
                                    & "', line " & reader.LineNumber _
                                    & ", col " & reader.LinePosition)
            End Try
        End If
    End Function

    ''' <summary>
    ''' A missing attribute gives a DateTime of zero ticks, which the merge code uses on both sides
    ''' to mean "no date". DateTime.Parse reads the text with the current culture's formats, so a
    ''' value the culture cannot read raises the positioned error below.
    ''' </summary>
    Private Function GetDateAttr(ByVal sAttrName As String) As DateTime
        Dim sVal As String = reader.GetAttribute(sAttrName)
        If Len(sVal) = 0 Then
            GetDateAttr = New DateTime(0)
        Else
            Try
                GetDateAttr = DateTime.Parse(sVal)
            Catch ex As Exception
                Throw New Exception("Date value expected for attribute '" & sAttrName _
                                    & "', line " & reader.LineNumber _
                                    & ", col " & reader.LinePosition)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Only the first character is checked, and the check is case-sensitive. "t" and "true" give
    ''' True, and "f" and "false" give False. "True", "1" or "yes" throw. A missing attribute yields
    ''' bDefVal.
    ''' </summary>
    Private Function GetBoolAttr(ByVal sAttrName As String, ByVal bDefVal As Boolean) As Boolean
        Dim sVal As String = reader.GetAttribute(sAttrName)
        If Len(sVal) = 0 Then
            GetBoolAttr = bDefVal
        ElseIf sVal.Chars(0) = "t"c Then
            GetBoolAttr = True
        ElseIf sVal.Chars(0) = "f"c Then
            GetBoolAttr = False
        Else
            Throw New Exception("Boolean value (t/f) expected for attribute '" & sAttrName _
                                & "', line " & reader.LineNumber _
                                & ", col " & reader.LinePosition)
        End If
    End Function

    ''' <summary>
    ''' The b_ flags choose which sections are merged, and bCLinks, bALinks and bTLinks choose
    ''' whether each item's links element is read for that section. pBar and lbl are reused by each
    ''' section for its progress. Every error is caught here and shown in one message box. Items and
    ''' rows saved before the error remain.
    ''' </summary>
    Public Sub ImportAllBimData(ByVal sFileName As String, _
                                ByVal b_Contacts As Boolean, _
                                ByVal bCLinks As Boolean, _
                                ByVal b_Apps As Boolean, _
                                ByVal bALinks As Boolean, _
                                ByVal b_Tasks As Boolean, _
                                ByVal bTLinks As Boolean, _
                                ByRef pBar As ProgressBar, _
                                ByRef lbl As Label)
        ' The flags are stored before any reading, because the link importers consult them partway
        ' through other sections.
        bContacts = b_Contacts
        bApps = b_Apps
        bTasks = b_Tasks
        ' When no section is chosen, the method returns before the file is opened.
        If (Not bContacts) And (Not bApps) And (Not bTasks) Then Exit Sub

        Try
            ' Opening the file inside the Try means a missing or unreadable file also ends in the
            ' message box, and the Finally block closes whatever was opened.
            reader = New XmlTextReader(sFileName)

            ' The first start tag must be root; any other name aborts the import with the name
            ' found.
            sElemName = NextXmlElement()
            If sElemName <> "root" Then
                Throw New Exception("root element expected, found: " & sElemName)
            End If

            ' The loop runs until the input ends. Each branch must leave a new name in sElemName
            ' or the loop would not advance. The section importers and SkipXmlElement all leave
            ' the next element's name there.
            sElemName = NextXmlElement()
            While Len(sElemName) > 0
                Select Case sElemName
                Case "contacts"
                    If bContacts Then ImportContactsData(pBar, lbl, bCLinks) Else SkipXmlElement()
                Case "appointments"
                    If bApps Then ImportAppointsData(pBar, lbl, bALinks) Else SkipXmlElement()
                Case "tasks"
                    If bTasks Then ImportTasksData(pBar, lbl, bTLinks) Else SkipXmlElement()
                ' Unknown top-level elements are passed over together with all their content.
                Case Else
                    SkipXmlElement()
                End Select
            End While
        Catch ex As Exception
            MsgBox("Error importing BIM data: " + ex.Message)
        Finally
            ' The reader is closed and cleared, so a later call starts with a fresh reader.
            If Not reader Is Nothing Then
                reader.Close()
                reader = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a filter string for Restrict by appending [name]="value" and joining terms with " and
    ''' ". An empty value adds nothing. For example, FirstName "Ann", LastName "" and CompanyName
    ''' "Acme" give [FirstName]="Ann" and [CompanyName]="Acme".
    ''' </summary>
    Private Function GetFilterCrit(ByVal sFilter As String, _
                                   ByVal sName As String, _
                                   ByVal sValue As String)
        If Len(sValue) = 0 Then
            Return sFilter
        End If
        If Len(sFilter) > 0 Then sFilter = sFilter & " and "
        sFilter = sFilter & "[" & sName & "]=""" & sValue & """"
        GetFilterCrit = sFilter
    End Function

    ''' <summary>
    ''' Resolves a contact in three steps: by OID, then by an exact name and company match among the
    ''' Restrict results, then by creating and saving a new contact. The result is saved in each
    ''' case, so it has an Oid that the link rows can use.
    ''' </summary>
    Private Function GetProperContact(ByVal iOID As Integer, ByVal sFirst As String, ByVal sLast As String, ByVal sCompany As String, ByVal sFileAs As String) As Contact

        Dim pItem As Contact = Nothing
        ' A missing oid reads as 0 and skips this lookup. A failed lookup, for example for an OID
        ' that no longer exists, is swallowed so the name search runs instead.
        If iOID > 0 Then
            Try
                pItem = pOLA.GetItemFromOid(iOID, ItemType.Contact)
            Catch ex As Exception
            End Try
        End If

        If pItem Is Nothing Then
            Dim oi As OutlookItemCollection = Nothing
            Try
                ' Empty fields are left out of the filter, so it can match more contacts than
                ' wanted. The comparison in the loop then requires all three fields to be equal,
                ' empty ones included. For example, a file entry with only LastName "Lee" rejects
                ' a stored "Ann Lee", because "Ann" is not "".
                Dim sFilter As String = GetFilterCrit("", "FirstName", sFirst)
                sFilter = GetFilterCrit(sFilter, "LastName", sLast)
                sFilter = GetFilterCrit(sFilter, "CompanyName", sCompany)
                oi = pOLA.Contacts.Items.Restrict(sFilter)
                ' For Each assigns to pItem itself, so Exit Try keeps the matching contact in
                ' pItem, and the Finally block still disposes the collection. Running off the end
                ' of the loop reaches the line that clears pItem, so the last contact examined is
                ' not kept.
                For Each pItem In oi
                    With pItem
                        If .FirstName = sFirst And .LastName = sLast And .CompanyName = sCompany Then
                            Exit Try
                        End If
                    End With
                Next
                pItem = Nothing
            Catch ex As Exception
            Finally
                If Not (oi Is Nothing) Then
                    oi.Dispose()
                    oi = Nothing
                End If
            End Try
        End If

        ' The new contact gets the four key fields from the file and is saved at once, so it has
        ' an Oid before its basic, custom and link data are merged.
        If pItem Is Nothing Then
            pItem = pOLA.CreateContact
            With pItem
                .FirstName = sFirst
                .LastName = sLast
                .CompanyName = sCompany
                .FileAs = sFileAs
                .Save()
            End With
        End If

        Return pItem
    End Function

    ''' <summary>
    ''' Called with the reader on the contacts element. For each contact child it finds or creates
    ''' the item, then handles that contact's basic, custom and links children in any order. It
    ''' stops at the first name that is none of these, which is either the next contact or the
    ''' element after the section.
    ''' </summary>
    Private Sub ImportContactsData(ByRef pBar As ProgressBar, ByRef lbl As Label, ByVal bLinks As Boolean)

        Dim iTotalContacts As Integer = GetIntAttr("count")
        ' With a count of 0 the section is skipped, so no progress bar is set up.
        If iTotalContacts = 0 Then SkipXmlElement() : Exit Sub
        lbl.Text = "Importing contacts..."
        ' DoEvents lets the label repaint before the long import loop runs.
        Application.DoEvents()
        pBar.Minimum = 0
        ' Value rises once per contact element, and a ProgressBar throws when Value exceeds
        ' Maximum. The count attribute must therefore be at least the number of contact elements.
        ' A missing or zero count passes over the section before any contact is read.
        pBar.Maximum = iTotalContacts
        pBar.Value = 0

        ' The outer loop runs while the current element is a contact. The name it stops on, such
        ' as "appointments", is left in sElemName for ImportAllBimData.
        sElemName = NextXmlElement()
        Dim cnt As Integer = 0
        Do While sElemName = "contact"

            ' All key attributes are read here, while the reader is still on the contact element;
            ' GetAttribute reads only the current element.
            Dim iOID As Integer = GetIntAttr("oid")
            Dim sFirst As String = GetStrAttr("firstName")
            Dim sLast As String = GetStrAttr("lastName")
            Dim sCompany As String = GetStrAttr("companyName")
            Dim sFileAs As String = GetStrAttr("fileAs")
            Dim pItem As Contact = GetProperContact(iOID, sFirst, sLast, sCompany, sFileAs)
            ' Each child handler returns with the next element's name, so the inner loop
            ' dispatches again without reading.
            sElemName = NextXmlElement()
            Do While Len(sElemName) > 0
                Select Case sElemName
                Case "basic"
                    ImportContactBasicData(pItem)
                Case "custom"
                    ImportContactCustomData(pItem)
                Case "links"
                    If bLinks Then ImportContactLinks(pItem.Oid) Else SkipXmlElement()
                Case Else
                    ' Any other name, such as the next contact, ends this contact, and the outer
                    ' loop tests it.
                    Exit Do
                End Select
            Loop

            cnt = cnt + 1
            ' Value counts finished contacts, so after the third contact the bar reads 3 of
            ' Maximum.
            pBar.Value = cnt
        Loop
        lbl.Text = "All contacts successfully imported!"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Merges the data children of a basic element. A field is written only when the contact's
    ''' current value is empty and the incoming value is not, so existing values win. Unknown names
    ''' are ignored. The loop ends at the first element that is not data, and its name stays in
    ''' sElemName. The contact is saved once at the end, and only if something changed.
    ''' </summary>
    Private Sub ImportContactBasicData(ByRef pItem As InTheHand.PocketOutlook.Contact)

        Dim bNeedSave As Boolean = False
        Dim sName, sData, sOldText, sNewText As String
        Dim dtVal As DateTime
        Dim hProps As Hashtable
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then Exit Do
            ' Both attributes are taken from the current data element before anything moves the
            ' reader.
            sData = GetStrAttr("value")
            sName = GetStrAttr("name")
            With pItem
                Select Case sName
                Case "Anniversary"
                    ' Dates use the zero-tick DateTime as "unset", both for the stored value and
                    ' for a missing attribute. So a stored date is never replaced, and an empty
                    ' attribute does not clear it.
                    dtVal = GetDateAttr("value")
                    If (.Anniversary = New DateTime(0)) And (dtVal <> New DateTime(0)) Then
                        .Anniversary = dtVal
                        bNeedSave = True
                    End If
                Case "AssistantName"
                    If (.AssistantName = "") And (sData <> "") Then
                        .AssistantName = sData
                        bNeedSave = True
                    End If
                Case "AssistantTelephoneNumber"
                    If (.AssistantTelephoneNumber = "") And (sData <> "") Then
                        .AssistantTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "Birthday"
                    dtVal = GetDateAttr("value")
                    If (.Birthday = New DateTime(0)) And (dtVal <> New DateTime(0)) Then
                        .Birthday = dtVal
                        bNeedSave = True
                    End If
                Case "Body"
                    ' The stored body is split by GetBodyNote and GetBodyCustomData. Only when its
                    ' note part is empty is the body rebuilt by CreateBodyFromParts from the
                    ' imported text and the existing custom parts. It is then written through
                    ' StringToAsciiz into BodyInk.
                    sOldText = GetBodyNote(pItem)
                    hProps = GetBodyCustomData(pItem)
                    If (sOldText = "") And (sData <> "") Then
                        sNewText = CreateBodyFromParts(sData, hProps)
                        .BodyInk = StringToAsciiz(sNewText)
                        bNeedSave = True
                    End If
                Case "Business2TelephoneNumber"
                    If (.Business2TelephoneNumber = "") And (sData <> "") Then
                        .Business2TelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "BusinessAddressCity"
                    If (.BusinessAddressCity = "") And (sData <> "") Then
                        .BusinessAddressCity = sData
                        bNeedSave = True
                    End If
                Case "BusinessAddressCountry"
                    If (.BusinessAddressCountry = "") And (sData <> "") Then
                        .BusinessAddressCountry = sData
                        bNeedSave = True
                    End If
                Case "BusinessAddressPostalCode"
                    If (.BusinessAddressPostalCode = "") And (sData <> "") Then
                        .BusinessAddressPostalCode = sData
                        bNeedSave = True
                    End If
                Case "BusinessAddressState"
                    If (.BusinessAddressState = "") And (sData <> "") Then
                        .BusinessAddressState = sData
                        bNeedSave = True
                    End If
                Case "BusinessAddressStreet"
                    If (.BusinessAddressStreet = "") And (sData <> "") Then
                        .BusinessAddressStreet = sData
                        bNeedSave = True
                    End If
                Case "BusinessFaxNumber"
                    If (.BusinessFaxNumber = "") And (sData <> "") Then
                        .BusinessFaxNumber = sData
                        bNeedSave = True
                    End If
                Case "BusinessTelephoneNumber"
                    If (.BusinessTelephoneNumber = "") And (sData <> "") Then
                        .BusinessTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "CarTelephoneNumber"
                    If (.CarTelephoneNumber = "") And (sData <> "") Then
                        .CarTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "Categories"
                    If (.Categories = "") And (sData <> "") Then
                        .Categories = sData
                        bNeedSave = True
                    End If
                Case "Children"
                    If (.Children = "") And (sData <> "") Then
                        .Children = sData
                        bNeedSave = True
                    End If
                Case "Department"
                    If (.Department = "") And (sData <> "") Then
                        .Department = sData
                        bNeedSave = True
                    End If
                Case "Email1Address"
                    If (.Email1Address = "") And (sData <> "") Then
                        .Email1Address = sData
                        bNeedSave = True
                    End If
                Case "Email2Address"
                    If (.Email2Address = "") And (sData <> "") Then
                        .Email2Address = sData
                        bNeedSave = True
                    End If
                Case "Email3Address"
                    If (.Email3Address = "") And (sData <> "") Then
                        .Email3Address = sData
                        bNeedSave = True
                    End If
                Case "Home2TelephoneNumber"
                    If (.Home2TelephoneNumber = "") And (sData <> "") Then
                        .Home2TelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "HomeAddressCity"
                    If (.HomeAddressCity = "") And (sData <> "") Then
                        .HomeAddressCity = sData
                        bNeedSave = True
                    End If
                Case "HomeAddressCountry"
                    If (.HomeAddressCountry = "") And (sData <> "") Then
                        .HomeAddressCountry = sData
                        bNeedSave = True
                    End If
                Case "HomeAddressPostalCode"
                    If (.HomeAddressPostalCode = "") And (sData <> "") Then
                        .HomeAddressPostalCode = sData
                        bNeedSave = True
                    End If
                Case "HomeAddressState"
                    If (.HomeAddressState = "") And (sData <> "") Then
                        .HomeAddressState = sData
                        bNeedSave = True
                    End If
                Case "HomeAddressStreet"
                    If (.HomeAddressStreet = "") And (sData <> "") Then
                        .HomeAddressStreet = sData
                        bNeedSave = True
                    End If
                Case "HomeFaxNumber"
                    If (.HomeFaxNumber = "") And (sData <> "") Then
                        .HomeFaxNumber = sData
                        bNeedSave = True
                    End If
                Case "HomeTelephoneNumber"
                    If (.HomeTelephoneNumber = "") And (sData <> "") Then
                        .HomeTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "JobTitle"
                    If (.JobTitle = "") And (sData <> "") Then
                        .JobTitle = sData
                        bNeedSave = True
                    End If
                Case "MiddleName"
                    If (.MiddleName = "") And (sData <> "") Then
                        .MiddleName = sData
                        bNeedSave = True
                    End If
                Case "MobileTelephoneNumber"
                    If (.MobileTelephoneNumber = "") And (sData <> "") Then
                        .MobileTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "OfficeLocation"
                    If (.OfficeLocation = "") And (sData <> "") Then
                        .OfficeLocation = sData
                        bNeedSave = True
                    End If
                Case "OtherAddressCity"
                    If (.OtherAddressCity = "") And (sData <> "") Then
                        .OtherAddressCity = sData
                        bNeedSave = True
                    End If
                Case "OtherAddressCountry"
                    If (.OtherAddressCountry = "") And (sData <> "") Then
                        .OtherAddressCountry = sData
                        bNeedSave = True
                    End If
                Case "OtherAddressPostalCode"
                    If (.OtherAddressPostalCode = "") And (sData <> "") Then
                        .OtherAddressPostalCode = sData
                        bNeedSave = True
                    End If
                Case "OtherAddressState"
                    If (.OtherAddressState = "") And (sData <> "") Then
                        .OtherAddressState = sData
                        bNeedSave = True
                    End If
                Case "OtherAddressStreet"
                    If (.OtherAddressStreet = "") And (sData <> "") Then
                        .OtherAddressStreet = sData
                        bNeedSave = True
                    End If
                Case "PagerNumber"
                    If (.PagerNumber = "") And (sData <> "") Then
                        .PagerNumber = sData
                        bNeedSave = True
                    End If
                Case "RadioTelephoneNumber"
                    If (.RadioTelephoneNumber = "") And (sData <> "") Then
                        .RadioTelephoneNumber = sData
                        bNeedSave = True
                    End If
                Case "Spouse"
                    If (.Spouse = "") And (sData <> "") Then
                        .Spouse = sData
                        bNeedSave = True
                    End If
                Case "Suffix"
                    If (.Suffix = "") And (sData <> "") Then
                        .Suffix = sData
                        bNeedSave = True
                    End If
                Case "Title"
                    If (.Title = "") And (sData <> "") Then
                        .Title = sData
                        bNeedSave = True
                    End If
                Case "WebPage"
                    If (.WebPage = "") And (sData <> "") Then
                        .WebPage = sData
                        bNeedSave = True
                    End If
                Case "YomiCompanyName"
                    If (.YomiCompanyName = "") And (sData <> "") Then
                        .YomiCompanyName = sData
                        bNeedSave = True
                    End If
                Case "YomiFirstName"
                    If (.YomiFirstName = "") And (sData <> "") Then
                        .YomiFirstName = sData
                        bNeedSave = True
                    End If
                Case "YomiLastName"
                    If (.YomiLastName = "") And (sData <> "") Then
                        .YomiLastName = sData
                        bNeedSave = True
                    End If
                End Select
            End With
        Loop
        ' One Save covers every field set in the loop, and an unchanged contact is not saved.
        If bNeedSave Then
            pItem.Save()
        End If
    End Sub

    ''' <summary>
    ''' Collects every data name and value first, then applies them. "Group" assigns the contact to
    ''' a group. Each other name becomes a CONTACT_PROFILES row unless the contact already has a row
    ''' with that name. Finally the body is rebuilt with all collected values and the contact is
    ''' saved.
    ''' </summary>
    Private Sub ImportContactCustomData(ByRef pItem As InTheHand.PocketOutlook.Contact)
        Dim hProps As New Hashtable
        Dim hAttrs As New Hashtable

        Dim sName, sValue As String
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then Exit Do
            ' The name is read raw, without line-break conversion. Entries without a name are
            ' dropped. A repeated name replaces the earlier value, so the last one wins.
            sName = reader.GetAttribute("name")
            sValue = GetStrAttr("value")
            If Len(sName) > 0 Then
                hProps(sName) = sValue
                ' The field's type attributes are kept with it: by the inserts below the reader has
                ' moved past the entries.
                hAttrs(sName) = New Object() {GetIntAttr("type", vbString), GetStrAttr("format"), GetIntAttr("imp", ciImpNormal), GetIntAttr("url", 0), GetIntAttr("flags", 0)}
            End If
        Loop
        ' The sorted keys make the profile rows get inserted in name order.
        Dim alProps As New ArrayList(hProps.Keys)
        alProps.Sort()
        ' A group is applied only when the contact already has categories. The first category,
        ' trimmed, is passed with the group value to AddGroupAsNeeded. For example, Categories
        ' "Work, Golf" passes "Work". A nonzero ID links the contact to that group.
        If alProps.Contains("Group") And Len(pItem.Categories) > 0 Then
            Dim asCategs As String() = Split(pItem.Categories, ",")
            Dim iGroupID As Integer = AddGroupAsNeeded(CStr(hProps("Group")), asCategs(0).Trim)
            If iGroupID <> 0 Then SetGroupForContact(pItem.Oid, iGroupID)
        End If

        ' Without any named data entry, the body is not rebuilt and the contact is not saved.
        If alProps.Count = 0 Then Exit Sub

        For Each sName In alProps
            ' Group is handled above and is not stored as a profile row.
            If sName = "Group" Then Continue For
            sValue = CStr(hProps(sName))
            ' Single quotes in the name are doubled so the name stays one SQL string literal. For
            ' example, O'Neil becomes 'O''Neil'.
            Dim sSQL As String = "select * from CONTACT_PROFILES where CP_CONTACT_ID = " _
                    & pItem.Oid & " and CP_NAME = '" & sName.Replace("'", "''") & "'"
            Dim rs As InTheHand.Data.Adoce.Recordset = AdoSelectDyn(sSQL)
            ' EOF means this contact has no row with this name. An existing row is left as it is,
            ' so the imported value does not overwrite it.
            If rs.EOF Then
                ' The five values come back by position in the order they were stored: type,
                ' format, importance, url, flags.
                Dim iType As Integer = hAttrs(sName)(0)
                Dim sFormat As String = hAttrs(sName)(1)
                Dim iImp As Integer = hAttrs(sName)(2)
                Dim iURL As Integer = hAttrs(sName)(3)
                Dim iFlags As Integer = hAttrs(sName)(4)
                With rs
                    .AddNew()
                    .Fields("CP_ID").Value = AdoGetID("CONTACT_PROFILES")
                    .Fields("CP_CONTACT_ID").Value = pItem.Oid
                    .Fields("CP_NAME").Value = sName
                    .Fields("CP_VALUE").Value = sValue
                    .Fields("CP_TYPE").Value = iType
                    .Fields("CP_FORMAT").Value = sFormat
                    .Fields("CP_IMPORTANCE").Value = iImp
                    .Fields("CP_URL").Value = iURL
                    .Fields("CP_FLAGS").Value = iFlags
                    .Update()
                End With
            End If
            rs.Close()
        Next

        ' The body is rebuilt from its current note and every collected value, Group included, and
        ' the contact is saved even when no profile row was added.
        Dim sOldText, sNewText As String
        sOldText = GetBodyNote(pItem)
        sNewText = CreateBodyFromParts(sOldText, hProps)
        pItem.BodyInk = StringToAsciiz(sNewText)

        pItem.Save()
    End Sub

    Private Sub ImportContactLinks(ByVal iOID As Integer)

        ' Depth of the links element itself. Its children (apps, tasks, contacts, notes, calls,
        ' docs) sit one level deeper, which the loop test relies on.
        Dim iDepth As Integer = reader.Depth
        sElemName = NextXmlElement()
        ' Each link handler returns with the next element name. A name not listed here, or one
        ' outside this links element (such as the tasks section after the last contact), ends the
        ' links and is handed back to ImportContactsData.
        Do While sElemName <> "" And reader.Depth > iDepth

            Select Case sElemName
            Case "apps"
                ' The same helpers serve contacts, appointments and tasks, with the table and
                ' column names passed in. APPOINTS_CONTACTS and TASKS_CONTACTS are also written
                ' from the appointment and task side, with owner and target columns swapped.
                ' Links to appointments, tasks or contacts come in only with their own section.
                If Not bApps Then SkipXmlElement() : Continue Do
                ImportContactAppoints(iOID, "APPOINTS_CONTACTS", "AC_CONTACT_ID", _
                                      "AC_APPOINT_ID", "AC_NOTE", "AC_ROLE", "AC_STATUS", "AC_ID")
            ' Task links follow the same rule as appointment links and are read only when the
            ' tasks section is chosen.
            Case "tasks"
                If Not bTasks Then SkipXmlElement() : Continue Do
                ImportContactAppoints(iOID, "TASKS_CONTACTS", "TC_CONTACT_ID", _
                                      "TC_TASK_ID", "TC_NOTE", "TC_ROLE", "TC_STATUS", "TC_ID")
            ' Contact-to-contact links need no flag check, because the contacts section is the one
            ' being imported.
            Case "contacts"
                ImportContactContacts(iOID, "CONTACTS_CONTACTS", "CC_CONTACT_ID", _
                                        "CC_CONTACT2_ID", "CC_NOTE", "CC_ID")
            ' Notes, calls and docs share one helper, and an empty column name means the table has
            ' no such column. Notes have no open flag. Docs have neither a subject nor an open
            ' flag, and they keep their URL in the file column and their description in the note
            ' column.
            Case "notes"
                ImportContactNotes(iOID, "CONTACT_NOTES", "CN_CONTACT_ID", _
                                   "CN_SUBJECT", "CN_FILE", "CN_NOTE", "CN_DATE", "", "CN_ID")
            Case "calls"
                ImportContactNotes(iOID, "CONTACT_CALLS", "CC_CONTACT_ID", _
                                   "CC_SUBJECT", "CC_FILE", "CC_DETAILS", "CC_DATE", "CC_OPEN", "CC_ID")
            Case "docs"
                ImportContactNotes(iOID, "CONTACT_DOCS", "CD_CONTACT_ID", _
                                   "", "CD_URL", "CD_DESC", "CD_DATE", "", "CD_ID")
            Case Else
                Exit Do
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' A generic importer for association rows with note, role and status. For each data child it
    ''' selects the owner's rows and asks AdoFind for the target oid in sAppField, then adds a row
    ''' only when AdoFind reports none. Role and status default to 1 when they are missing or 0. The
    ''' loop ends at the first element that is not data.
    ''' </summary>
    Private Sub ImportContactAppoints(ByVal iOID As Integer, _
                                      ByVal sTable As String, _
                                      ByVal sContactField As String, _
                                      ByVal sAppField As String, _
                                      ByVal sNoteField As String, _
                                      ByVal sRoleField As String, _
                                      ByVal sStatusField As String, _
                                      ByVal sIDField As String)

        Dim rs As Recordset
        Dim sSQL As String
        Dim bExists As Boolean
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then Exit Do
            ' The select is run again for each entry, after the row for the previous entry was
            ' added.
            sSQL = "select * from " & sTable _
                    & " where " & sContactField & " = " & iOID
            rs = AdoSelectDyn(sSQL)
            ' A missing oid reads as 0, and 0 is both what is searched for and what would be
            ' stored.
            bExists = AdoFind(rs, sAppField, GetIntAttr("oid", 0))
            If Not bExists Then
                With rs
                    .AddNew()
                    .Fields(sIDField).Value = AdoGetID(sTable)
                    .Fields(sContactField).Value = iOID
                    .Fields(sAppField).Value = GetIntAttr("oid", 0)
                    .Fields(sNoteField).Value = GetStrAttr("note")
                    .Fields(sRoleField).Value = GetIntAttr("role", 1)
                    .Fields(sStatusField).Value = GetIntAttr("status", 1)
                    .Update()
                End With
            End If
            rs.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Works like ImportContactAppoints for contact-to-contact rows, which have only a note. Only
    ''' the row from this contact to the target is written here.
    ''' </summary>
    Private Sub ImportContactContacts(ByVal iOID As Integer, _
                                     ByVal sTable As String, _
                                     ByVal sContactField As String, _
                                     ByVal sContact2Field As String, _
                                     ByVal sNoteField As String, _
                                     ByVal sIDField As String)
        Dim rs As Recordset
        Dim sSQL As String
        Dim bExists As Boolean
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then Exit Do
            sSQL = "select * from " & sTable & " where " & sContactField & " = " & iOID
            rs = AdoSelectDyn(sSQL)
            bExists = AdoFind(rs, sContact2Field, GetIntAttr("oid", 0))
            If Not bExists Then
                With rs
                    .AddNew()
                    .Fields(sIDField).Value = AdoGetID(sTable)
                    .Fields(sContactField).Value = iOID
                    .Fields(sContact2Field).Value = GetIntAttr("oid", 0)
                    .Fields(sNoteField).Value = GetStrAttr("note")
                    .Update()
                End With
            End If
            rs.Close()
        Loop
    End Sub

    ''' <summary>
    ''' A generic importer for the notes, calls and docs tables of all three item types. The owner's
    ''' rows are scanned, and an entry counts as present when a row has the same file and note, and
    ''' the same subject where the table has one. The date and open flag are not compared, so an
    ''' entry that differs only in date is not added again.
    ''' </summary>
    Private Sub ImportContactNotes(ByVal iOID As Integer, _
                                   ByVal sTable As String, _
                                   ByVal sContactField As String, _
                                   ByVal sSubjectField As String, _
                                   ByVal sFileField As String, _
                                   ByVal sNoteField As String, _
                                   ByVal sDateField As String, _
                                   ByVal sOpenField As String, _
                                   ByVal sIDField As String)
        Dim rs As Recordset
        Dim sSQL As String
        Dim bExists As Boolean
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then Exit Do
            sSQL = "select * from " & sTable & " where " & sContactField & " = " & iOID
            rs = AdoSelectDyn(sSQL)
            ' All three attributes are read before the scan, because the same values are used both
            ' to compare and to insert.
            Dim sSubject As String = GetStrAttr("subject"), sFile As String = GetStrAttr("file"), sNote As String = GetStrAttr("note")
            ' The same owner may hold several rows; only one with this subject (where the table
            ' has one), file and text is the same row.
            bExists = False
            ' The scan stops at the first matching row or at the end of the owner's rows.
            Do While Not (rs.EOF Or bExists)
                ' Appending "" turns each field value into a string for the comparison with the
                ' attribute text.
                bExists = rs.Fields(sFileField).Value & "" = sFile And rs.Fields(sNoteField).Value & "" = sNote _
                    And (Len(sSubjectField) = 0 OrElse rs.Fields(sSubjectField).Value & "" = sSubject)
                rs.MoveNext()
            Loop
            If Not bExists Then
                With rs
                    .AddNew()
                    .Fields(sIDField).Value = AdoGetID(sTable)
                    .Fields(sContactField).Value = iOID
                    If Len(sSubjectField) > 0 Then
                        .Fields(sSubjectField).Value = sSubject
                    End If
                    .Fields(sFileField).Value = sFile
                    .Fields(sNoteField).Value = sNote
                    ' A missing date is stored as the zero-tick DateTime.
                    .Fields(sDateField).Value = GetDateAttr("date")
                    If Len(sOpenField) > 0 Then
                        ' A missing open attribute stores True.
                        rs.Fields(sOpenField).Value = GetBoolAttr("open", True)
                    End If
                    .Update()
                End With
            End If
            rs.Close()
        Loop
    End Sub

    ''' <summary>
    ''' Works like ImportContactsData for appointment elements. Items are keyed by oid, subject,
    ''' start and end, and each appointment has basic and links children. The count attribute bounds
    ''' the progress bar in the same way.
    ''' </summary>
    Private Sub ImportAppointsData(ByRef pBar As ProgressBar, ByRef lbl As Label, ByVal bLinks As Boolean)
        Dim iTotalAppoints As Integer = GetIntAttr("count")
        If iTotalAppoints = 0 Then SkipXmlElement() : Exit Sub
        lbl.Text = "Importing appointments..."
        Application.DoEvents()
        pBar.Minimum = 0
        pBar.Maximum = iTotalAppoints
        pBar.Value = 0

        sElemName = NextXmlElement()
        Dim cnt As Integer = 0
        Do While sElemName = "appointment"

            Dim iOID As Integer = GetIntAttr("oid")
            Dim sSubject As String = GetStrAttr("subject")
            Dim dtStarts As DateTime = GetDateAttr("starts")
            Dim dtEnds As DateTime = GetDateAttr("ends")
            ' Start and end come from the appointment element itself and are used both to match an
            ' existing item and to create a new one.
            Dim pItem As Appointment = GetProperAppoint(iOID, sSubject, dtStarts, dtEnds)
            sElemName = NextXmlElement()
            Do While Len(sElemName) > 0
                Select Case sElemName
                Case "basic"
                    ImportAppointBasicData(pItem)
                Case "links"
                    If bLinks Then ImportAppointLinks(pItem.Oid) Else SkipXmlElement()
                Case Else
                    Exit Do
                End Select
            Loop

            cnt = cnt + 1
            pBar.Value = cnt
        Loop
        lbl.Text = "All appointments successfully imported!"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Resolves an appointment by OID, then among appointments with the same subject whose Start
    ''' and End both equal the file's values, and otherwise creates and saves a new one. For
    ''' example, two "Review" appointments on different days resolve to the one whose times match
    ''' exactly.
    ''' </summary>
    Private Function GetProperAppoint(ByVal iOID As Integer, ByVal sSubject As String, ByVal dtStarts As DateTime, ByVal dtEnds As DateTime) As Appointment
        Dim pItem As Appointment = Nothing
        If iOID > 0 Then
            Try
                pItem = pOLA.GetItemFromOid(iOID, ItemType.Appointment)
            Catch ex As Exception
            End Try
        End If

        If pItem Is Nothing Then
            Dim oi As OutlookItemCollection = Nothing
            Try
                Dim sFilter As String = GetFilterCrit("", "Subject", sSubject)
                oi = pOLA.Calendar.Items.Restrict(sFilter)
                For Each pItem In oi
                    With pItem
                        If .Start = dtStarts And .[End] = dtEnds Then
                            Exit Try
                        End If
                    End With
                Next
                pItem = Nothing
            Catch ex As Exception
            Finally
                If Not (oi Is Nothing) Then
                    oi.Dispose()
                    oi = Nothing
                End If
            End Try
        End If

        If pItem Is Nothing Then
            pItem = pOLA.CreateAppointment
            With pItem
                .Subject = sSubject
                .Start = dtStarts
                .[End] = dtEnds
                .Save()
            End With
        End If

        Return pItem
    End Function

    ''' <summary>
    ''' Merges the data children of a basic element, and handles recepients and recurrence children
    ''' at the same point. Text fields are filled only when empty. Flags and numeric settings are
    ''' overwritten whenever they differ, so for these the file wins. The appointment is saved once
    ''' at the end if anything changed.
    ''' </summary>
    Private Sub ImportAppointBasicData(ByRef pItem As InTheHand.PocketOutlook.Appointment)

        Dim bNeedSave As Boolean = False
        Dim sName, sData As String
        Dim bVal As Boolean
        Dim lVal As Long
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then
                ' The element name must be spelled "recepients", as the file writes it.
                If sElemName = "recepients" Then
                    ImportAppointRecepients(pItem, bNeedSave)
                ElseIf sElemName = "recurrence" Then
                    ' True lets the recurrence import apply StartTime and EndTime, which apply
                    ' only to appointments.
                    ImportRecurrencePattern(pItem.RecurrencePattern, True, bNeedSave)
                Else
                    Exit Do
                End If
            End If
            sData = GetStrAttr("value")
            sName = GetStrAttr("name")
            With pItem
                Select Case sName
                Case "AllDayEvent"
                    ' The value defaults to False when missing, so a data element without a value
                    ' clears the flag.
                    bVal = GetBoolAttr("value", False)
                    If .AllDayEvent <> bVal Then
                        .AllDayEvent = bVal
                        bNeedSave = True
                    End If
                Case "Body"
                    If (.Body = "") And (sData <> "") Then
                        .Body = sData
                        bNeedSave = True
                    End If
                Case "BusyStatus"
                    ' A missing value reads as 0, so this compare-and-set can reset the status to
                    ' 0.
                    If .BusyStatus <> GetIntAttr("value") Then
                        .BusyStatus = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "Categories"
                    If (.Categories = "") And (sData <> "") Then
                        .Categories = sData
                        bNeedSave = True
                    End If
                Case "Location"
                    If (.Location = "") And (sData <> "") Then
                        .Location = sData
                        bNeedSave = True
                    End If
                Case "ReminderMinutesBeforeStart"
                    ' The value is a tick count, not minutes: TimeSpan(lVal) treats it as
                    ' 100-nanosecond ticks. For example, 15 minutes is 9,000,000,000 ticks.
                    lVal = GetLongAttr("value")
                    If .ReminderMinutesBeforeStart.Ticks <> lVal Then
                        .ReminderMinutesBeforeStart = New TimeSpan(lVal)
                        bNeedSave = True
                    End If
                Case "ReminderOptions"
                    If .ReminderOptions <> GetIntAttr("value") Then
                        .ReminderOptions = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "ReminderSet"
                    bVal = GetBoolAttr("value", False)
                    If .ReminderSet <> bVal Then
                        .ReminderSet = bVal
                        bNeedSave = True
                    End If
                Case "ReminderSoundFile"
                    If (.ReminderSoundFile = "") And (sData <> "") Then
                        .ReminderSoundFile = sData
                        bNeedSave = True
                    End If
                Case "Sensitivity"
                    If .Sensitivity <> GetIntAttr("value") Then
                        .Sensitivity = GetIntAttr("value")
                        bNeedSave = True
                    End If
                End Select
            End With
        Loop
        ' One Save covers changes from the data entries, the recipients and the recurrence
        ' pattern.
        If bNeedSave Then
            pItem.Save()
        End If
    End Sub

    ''' <summary>
    ''' Adds each data name and address not already present as the same pair, then stops at the
    ''' first end tag or at a start tag that is not data. The same name with a different address is
    ''' added as another recipient. bNeedSave is passed ByRef, so the caller saves once.
    ''' </summary>
    Private Sub ImportAppointRecepients(ByRef pItem As InTheHand.PocketOutlook.Appointment, ByRef bNeedSave As Boolean)
        Dim bEndElement As Boolean
        Dim bDup As Boolean
        Dim sName, sAddress As String
        Dim pRec As Recipient
        Dim pRecN As Recipient
        Do
            bEndElement = False
            sElemName = CheckForEndElement(bEndElement)
            If bEndElement Then
                Exit Do
            End If
            If sElemName <> "data" Then Exit Do
            sName = GetStrAttr("name")
            sAddress = GetStrAttr("address")
            bDup = False
            ' Every existing recipient is checked, and any match marks the entry as a duplicate.
            For Each pRec In pItem.Recipients
                If (pRec.Name = sName) And (pRec.Address = sAddress) Then
                    bDup = True
                End If
            Next
            If Not bDup Then
                pRecN = pItem.Recipients.Add(sName)
                pRecN.Address = sAddress
                bNeedSave = True
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Shared by appointments and tasks, with bAppoint set only for appointments. Each setting is
    ''' written when it differs, but only if it fits the current RecurrenceType. RecurrenceType, and
    ''' NoEndDate, must therefore come before the settings that depend on them. For example,
    ''' DayOfMonth listed before RecurrenceType=Monthly on a weekly item is ignored.
    ''' </summary>
    Private Sub ImportRecurrencePattern(ByRef rp As RecurrencePattern, ByVal bAppoint As Boolean, ByRef bNeedSave As Boolean)
        Dim bEndElement As Boolean
        Do
            bEndElement = False
            sElemName = CheckForEndElement(bEndElement)
            If bEndElement Then
                Exit Do
            End If
            If sElemName <> "data" Then Exit Do
            Dim sName As String = GetStrAttr("name")
            With rp
                Select Case sName
                ' Changing the type here changes which of the later settings in this element are
                ' applied.
                Case "RecurrenceType"
                    If .RecurrenceType <> GetIntAttr("value") Then
                        .RecurrenceType = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "DayOfMonth"
                    ' DayOfMonth is applied only for Monthly and Yearly patterns.
                    If ((.RecurrenceType = RecurrenceType.Monthly) Or (.RecurrenceType = RecurrenceType.Yearly)) _
                            AndAlso (.DayOfMonth <> GetIntAttr("value")) Then
                        .DayOfMonth = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "DayOfWeekMask"
                    ' DayOfWeekMask is applied only for Weekly, MonthNth and YearNth patterns.
                    If ((.RecurrenceType = RecurrenceType.Weekly) Or (.RecurrenceType = RecurrenceType.MonthNth) _
                        Or (.RecurrenceType = RecurrenceType.YearNth)) _
                            AndAlso (.DayOfWeekMask <> GetIntAttr("value")) Then
                        .DayOfWeekMask = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "EndTime"
                    ' EndTime is ignored for tasks. A missing value (zero ticks) leaves it
                    ' unchanged.
                    If bAppoint Then
                        Dim dtVal As DateTime = GetDateAttr("value")
                        If (.EndTime <> dtVal) And (dtVal <> New DateTime(0)) Then
                            .EndTime = dtVal
                            bNeedSave = True
                        End If
                    End If
                Case "Instance"
                    ' Instance is applied only for MonthNth and YearNth patterns.
                    If ((.RecurrenceType = RecurrenceType.MonthNth) Or (.RecurrenceType = RecurrenceType.YearNth)) _
                            AndAlso (.Instance <> GetIntAttr("value")) Then
                        .Instance = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "Interval"
                    ' Interval is applied for Daily, Weekly, Monthly and MonthNth patterns, not
                    ' for Yearly or YearNth.
                    If ((.RecurrenceType = RecurrenceType.Daily) Or (.RecurrenceType = RecurrenceType.Weekly) _
                        Or (.RecurrenceType = RecurrenceType.Monthly) Or (.RecurrenceType = RecurrenceType.MonthNth)) _
                            AndAlso (.Interval <> GetIntAttr("value")) Then
                        .Interval = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "MonthOfYear"
                    ' MonthOfYear is applied only for Yearly and YearNth patterns.
                    If ((.RecurrenceType = RecurrenceType.Yearly) Or (.RecurrenceType = RecurrenceType.YearNth)) _
                            AndAlso (.MonthOfYear <> GetIntAttr("value")) Then
                        .MonthOfYear = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "NoEndDate"
                    Dim bVal As Boolean = GetBoolAttr("value", False)
                    If .NoEndDate <> bVal Then
                        .NoEndDate = bVal
                        bNeedSave = True
                    End If
                Case "Occurrences"
                    ' Occurrences is applied only while the pattern has an end, so it depends on
                    ' NoEndDate having been read first.
                    If Not .NoEndDate AndAlso (.Occurrences <> GetIntAttr("value")) Then
                        .Occurrences = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "PatternEndDate"
                    Dim dtVal As DateTime = GetDateAttr("value")
                    ' Pattern dates are filled only when unset, so a stored pattern start or end
                    ' date is kept.
                    If (.PatternEndDate = New DateTime(0)) And (dtVal <> New DateTime(0)) Then
                        .PatternEndDate = dtVal
                        bNeedSave = True
                    End If
                Case "PatternStartDate"
                    Dim dtVal As DateTime = GetDateAttr("value")
                    If (.PatternStartDate = New DateTime(0)) And (dtVal <> New DateTime(0)) Then
                        .PatternStartDate = dtVal
                        bNeedSave = True
                    End If
                Case "StartTime"
                    ' StartTime is ignored for tasks, and a missing value leaves it unchanged.
                    If bAppoint Then
                        Dim dtVal As DateTime = GetDateAttr("value")
                        If (.StartTime <> dtVal) And (dtVal <> New DateTime(0)) Then
                            .StartTime = dtVal
                            bNeedSave = True
                        End If
                    End If
                End Select
            End With
        Loop
    End Sub

    ''' <summary>
    ''' Reads an appointment's links element. Unlike ImportContactLinks, it has no depth check: the
    ''' loop runs until the first name it does not list, such as the next appointment, and that name
    ''' is left in sElemName.
    ''' </summary>
    Private Sub ImportAppointLinks(ByVal iOID As Integer)
        sElemName = NextXmlElement()
        Do Until sElemName = ""

            Select Case sElemName
            Case "contacts"
                If Not bContacts Then SkipXmlElement() : Continue Do
                ' The same APPOINTS_CONTACTS table as on the contact side, with the columns
                ' swapped so the appointment is the owner. Both sides test the same pair of
                ' columns, so a row written from either side is found from the other.
                ImportContactAppoints(iOID, "APPOINTS_CONTACTS", "AC_APPOINT_ID", _
                                      "AC_CONTACT_ID", "AC_NOTE", "AC_ROLE", "AC_STATUS", "AC_ID")
            ' Notes, calls and docs rows are owned by the appointment through the AN_, AC_ and AD_
            ' owner columns.
            Case "notes"
                ImportContactNotes(iOID, "APPOINT_NOTES", "AN_APPOINT_ID", _
                                   "AN_SUBJECT", "AN_FILE", "AN_NOTE", "AN_DATE", "", "AN_ID")
            Case "calls"
                ImportContactNotes(iOID, "APPOINT_CALLS", "AC_APPOINT_ID", _
                                   "AC_SUBJECT", "AC_FILE", "AC_DETAILS", "AC_DATE", "AC_OPEN", "AC_ID")
            Case "docs"
                ImportContactNotes(iOID, "APPOINT_DOCS", "AD_APPOINT_ID", _
                                   "", "AD_URL", "AD_DESC", "AD_DATE", "", "AD_ID")
            Case Else
                Exit Do
            End Select
        Loop

    End Sub

    ''' <summary>
    ''' Works like ImportContactsData for task elements. Items are keyed by oid, subject, start date
    ''' and due date, and each task has basic and links children.
    ''' </summary>
    Private Sub ImportTasksData(ByRef pBar As ProgressBar, ByRef lbl As Label, ByVal bLinks As Boolean)
        Dim iTotalTasks As Integer = GetIntAttr("count")
        If iTotalTasks = 0 Then SkipXmlElement() : Exit Sub
        lbl.Text = "Importing tasks..."
        Application.DoEvents()
        pBar.Minimum = 0
        pBar.Maximum = iTotalTasks
        pBar.Value = 0

        sElemName = NextXmlElement()
        Dim cnt As Integer = 0
        Do While sElemName = "task"

            Dim iOID As Integer = GetIntAttr("oid")
            Dim sSubject As String = GetStrAttr("subject")
            Dim dtStarts As DateTime = GetDateAttr("startDate")
            Dim dtEnds As DateTime = GetDateAttr("dueDate")
            Dim pItem As Task = GetProperTask(iOID, sSubject, dtStarts, dtEnds)
            sElemName = NextXmlElement()
            Do While Len(sElemName) > 0
                Select Case sElemName
                Case "basic"
                    ImportTaskBasicData(pItem)
                Case "links"
                    If bLinks Then ImportTaskLinks(pItem.Oid) Else SkipXmlElement()
                Case Else
                    Exit Do
                End Select
            Loop

            cnt = cnt + 1
            pBar.Value = cnt
        Loop
        lbl.Text = "All tasks successfully imported!"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Resolves a task by OID, then among tasks with the same subject whose StartDate and DueDate
    ''' both equal the file's values, and otherwise creates and saves a new one.
    ''' </summary>
    Private Function GetProperTask(ByVal iOID As Integer, ByVal sSubject As String, ByVal dtStarts As DateTime, ByVal dtEnds As DateTime) As Task
        Dim pItem As Task = Nothing
        If iOID > 0 Then
            Try
                pItem = pOLA.GetItemFromOid(iOID, ItemType.Task)
            Catch ex As Exception
            End Try
        End If

        If pItem Is Nothing Then
            Dim oi As OutlookItemCollection = Nothing
            Try
                Dim sFilter As String = GetFilterCrit("", "Subject", sSubject)
                oi = pOLA.Tasks.Items.Restrict(sFilter)
                For Each pItem In oi
                    With pItem
                        If .StartDate = dtStarts And .DueDate = dtEnds Then
                            Exit Try
                        End If
                    End With
                Next
                pItem = Nothing
            Catch ex As Exception
            Finally
                If Not (oi Is Nothing) Then
                    oi.Dispose()
                    oi = Nothing
                End If
            End Try
        End If

        If pItem Is Nothing Then
            pItem = pOLA.CreateTask()
            With pItem
                .Subject = sSubject
                .StartDate = dtStarts
                .DueDate = dtEnds
                .Save()
            End With
        End If

        Return pItem
    End Function

    ''' <summary>
    ''' Merges a task's basic data in the same way as for appointments. Text fields and ReminderTime
    ''' are filled only when empty, and flags and numbers are overwritten when they differ. A
    ''' recurrence child is handled inline.
    ''' </summary>
    Private Sub ImportTaskBasicData(ByRef pItem As InTheHand.PocketOutlook.Task)

        Dim bNeedSave As Boolean = False
        Dim sName, sData As String
        Dim bVal As Boolean
        Dim dtVal As DateTime
        Do
            sElemName = NextXmlElement()
            If sElemName <> "data" Then
                If sElemName = "recurrence" Then
                    ' False makes the recurrence import ignore StartTime and EndTime for tasks.
                    ImportRecurrencePattern(pItem.RecurrencePattern, False, bNeedSave)
                Else
                    Exit Do
                End If
            End If
            sData = GetStrAttr("value")
            sName = GetStrAttr("name")
            With pItem
                Select Case sName
                Case "Body"
                    If (.Body = "") And (sData <> "") Then
                        .Body = sData
                        bNeedSave = True
                    End If
                Case "Categories"
                    If (.Categories = "") And (sData <> "") Then
                        .Categories = sData
                        bNeedSave = True
                    End If
                Case "Complete"
                    bVal = GetBoolAttr("value", False)
                    If .Complete <> bVal Then
                        .Complete = bVal
                        bNeedSave = True
                    End If
                Case "Importance"
                    If .Importance <> GetIntAttr("value") Then
                        .Importance = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "ReminderOptions"
                    If .ReminderOptions <> GetIntAttr("value") Then
                        .ReminderOptions = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "ReminderSet"
                    bVal = GetBoolAttr("value", False)
                    If .ReminderSet <> bVal Then
                        .ReminderSet = bVal
                        bNeedSave = True
                    End If
                Case "ReminderSoundFile"
                    If (.ReminderSoundFile = "") And (sData <> "") Then
                        .ReminderSoundFile = sData
                        bNeedSave = True
                    End If
                Case "ReminderTime"
                    dtVal = GetDateAttr("value")
                    ' A stored reminder time is kept; only an unset one takes the file's non-empty
                    ' value.
                    If (.ReminderTime = New DateTime(0)) And (dtVal <> New DateTime(0)) Then
                        .ReminderTime = dtVal
                        bNeedSave = True
                    End If
                Case "Sensitivity"
                    If .Sensitivity <> GetIntAttr("value") Then
                        .Sensitivity = GetIntAttr("value")
                        bNeedSave = True
                    End If
                Case "TeamTask"
                    Dim b As Boolean = GetBoolAttr("value", False)
                    If .TeamTask <> b Then
                        .TeamTask = b
                        bNeedSave = True
                    End If
                End Select
            End With
        Loop
        If bNeedSave Then
            pItem.Save()
        End If
    End Sub

    ''' <summary>
    ''' Reads a task's links element. It ends at the first name it does not list, like
    ''' ImportAppointLinks, and leaves that name in sElemName.
    ''' </summary>
    Private Sub ImportTaskLinks(ByVal iOID As Integer)
        sElemName = NextXmlElement()
        Do Until sElemName = ""
            Select Case sElemName
            Case "contacts"
                If Not bContacts Then SkipXmlElement() : Continue Do
                ' TASKS_CONTACTS is used with the task as the owner, the mirror of the contact
                ' side, so the duplicate check sees rows written from either side.
                ImportContactAppoints(iOID, "TASKS_CONTACTS", "TC_TASK_ID", _
                                      "TC_CONTACT_ID", "TC_NOTE", "TC_ROLE", "TC_STATUS", "TC_ID")
            Case "notes"
                ImportContactNotes(iOID, "TASK_NOTES", "TN_TASK_ID", _
                                   "TN_SUBJECT", "TN_FILE", "TN_NOTE", "TN_DATE", "", "TN_ID")
            Case "calls"
                ImportContactNotes(iOID, "TASK_CALLS", "TC_TASK_ID", _
                                   "TC_SUBJECT", "TC_FILE", "TC_DETAILS", "TC_DATE", "TC_OPEN", "TC_ID")
            Case "docs"
                ImportContactNotes(iOID, "TASK_DOCS", "TD_TASK_ID", _
                                   "", "TD_URL", "TD_DESC", "TD_DATE", "", "TD_ID")
            Case Else
                Exit Do
            End Select
        Loop

    End Sub

End Module
