Imports InTheHand.Data.Adoce
Imports InTheHand.PocketOutlook

''' <summary>
''' Holds the contact-tree, detail-list and custom-data helpers that work against pOLA's contacts,
''' calendar and tasks and the local ADO tables. oTree and oRootNode are module-wide state set by
''' ProfilesTreeInit, and the three iSortBy fields decide how expanded nodes label their children.
''' </summary>
Module modProfiles
    Public Const csPersonalCategory As String = "Personal"
    Public Const csBusinessCategory As String = "Business"
    ''' <summary>
    ''' The two angle-bracketed names are pseudo-categories. IsContactShown treats
    ''' csAllCategoriesNode as no category test and csNoCategoryNode as only contacts with an empty
    ''' Categories string, and GetContactID returns -1 for any node whose text starts with '&lt;'.
    ''' </summary>
    Public Const csAllCategoriesNode As String = "<All Categories>"
    Public Const csNoCategoryNode As String = "<No Category>"
    Public Const csPersonalNode As String = "Personal"
    ''' <summary>
    ''' Serves two roles. It is the tag and text of the bucket for contacts with an empty
    ''' CompanyName (see AddSortedContactName), and it is the sentinel in ProfilesTreeExpandCompany
    ''' that switches from a Restrict query to a walk over all contacts.
    ''' </summary>
    Public Const csCompanyUnknownNode As String = "<No Company>"
    ''' <summary>
    ''' Display modes for AddSortedContactName: by company name, as 'First Last', or as 'Last,
    ''' First'; any other value yields no entries.
    ''' </summary>
    Public Const ciSortByCompany As Integer = 1
    Public Const ciSortByFirstLast As Integer = 2
    Public Const ciSortByLastFirst As Integer = 3
    ''' <summary>
    ''' Per-level display modes. Category and personal-group nodes default to listing companies,
    ''' while company and department nodes default to listing people as 'First Last'.
    ''' </summary>
    Public iSortByCat As Integer = ciSortByCompany
    Public iSortByGrp As Integer = ciSortByCompany
    Public iSortByDep As Integer = ciSortByFirstLast
    ''' <summary>
    ''' Set by ProfilesTreeInit for the duration of a build and reset to Nothing when it finishes.
    ''' EnsureParentInTree, and the FindTreeNode calls it makes, need oRootNode to be set again by
    ''' whoever calls them.
    ''' </summary>
    Public oTree As TreeView
    Public oRootNode As TreeNode

    ''' <summary>
    ''' Depth-first, pre-order search: the parent itself is tested first, then each child subtree in
    ''' order. The first node whose ImageIndex and Tag both match is returned, or Nothing when no
    ''' node matches. Tag is an Object, so its comparison with sKey is a late-bound VB comparison.
    ''' </summary>
    Public Function FindTreeNode( _
        ByRef oParentNode As System.Windows.Forms.TreeNode, _
        ByVal iIconType As Integer, _
        ByRef sKey As String) _
        As TreeNode
        Dim oNode As TreeNode

        If oParentNode.ImageIndex = iIconType And oParentNode.Tag = sKey Then
            Return oParentNode
        Else
            Dim i As Integer
            For i = 0 To oParentNode.Nodes.Count - 1
                oNode = FindTreeNode(oParentNode.Nodes(i), iIconType, sKey)
                If Not oNode Is Nothing Then Return oNode
            Next i
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a company name to its parent's name in three steps: find the company entry whose
    ''' CompanyName and FileAs both equal the name, read its CHILD_COMPANIES row by Oid, then load
    ''' the parent contact by CCO_PARENT_ID. Returns '_Root_' when there is no such company, no
    ''' parent row, or an error. ProfilesTreeInit puts the same sentinel on the root node, and
    ''' EnsureParentInTree stops on it.
    ''' </summary>
    Public Function GetParentCompany(ByRef sCompanyName As String) As String
        '
        'Get parent from SQL
        '
        Dim sParentCompany As String
        Dim rs As Recordset
        Dim oCo As Contact = Nothing

        Try
            ' Default result; it stays in place unless a parent contact is actually loaded.
            sParentCompany = "_Root_"
            Dim sSQL As String
            Dim sRestrict As String
            Dim sQt As String = Chr(34)
            sRestrict = "[CompanyName] = " & sQt & sCompanyName & sQt & _
                      " And [FileAs]=" & sQt & sCompanyName & sQt
            ' Requiring FileAs to equal the company name picks out the company's own entry, the
            ' shape CreateCompanyAsNeeded and SetParentCompany create, rather than a person who
            ' merely shares the CompanyName.
            oCo = pOLA.Contacts.Items.Find(sRestrict)
            If Not oCo Is Nothing Then
                rs = AdoSelect("SELECT * FROM CHILD_COMPANIES " & _
                   "WHERE CCO_COMPANY_ID=" & oCo.Oid)
                ' The company contact is released here because oCo is reused for the parent lookup
                ' below.
                oCo.Dispose()
                oCo = Nothing

                ' Only the first row is read, so at most one parent is ever reported for a
                ' company.
                If Not rs.EOF Then
                    Try
                        oCo = pOLA.GetItemFromOid(rs.Fields("CCO_PARENT_ID").Value, ItemType.Contact)
                        sParentCompany = oCo.CompanyName
                    Catch ex As Exception
                        Dim lVal As Integer = rs.Fields("CCO_PARENT_ID").Value
                        MsgBox("Error finding parent company " & lVal & ": " & ex.Message)
                        sSQL = "DELETE FROM CHILD_COMPANIES " & _
                           "WHERE CCO_PARENT_ID = " & lVal
                        AdoUpdate(sSQL)
                        sSQL = "DELETE FROM CHILD_COMPANIES " & _
                           "WHERE CCO_COMPANY_ID = " & lVal
                        AdoUpdate(sSQL)
                    Finally
                        If Not oCo Is Nothing Then oCo.Dispose()
                        oCo = Nothing
                    End Try
                End If
                rs.Close()
                rs = Nothing
            End If
        Catch ex As Exception
            MsgBox("Error getting parent company: " & ex.Message)
        Finally
            If Not oCo Is Nothing Then oCo.Dispose()
            oCo = Nothing
        End Try

        Return sParentCompany
    End Function

    ''' <summary>
    ''' Makes sure a company node exists for sParentCompany, creating missing ancestors first. The
    ''' recursive call on the grandparent runs before the node is added, so the chain is built
    ''' top-down and each node is attached under a parent that is already present. Every search
    ''' starts at oRootNode, so that must be set.
    ''' </summary>
    Public Sub EnsureParentInTree(ByRef sParentCompany As String)
        ' '_Root_' means the company sits directly under the root node, which is already there, so
        ' the recursion ends.
        If sParentCompany = "_Root_" Then Exit Sub

        Dim oParentNode As TreeNode = FindTreeNode(oRootNode, _
                                                   ciIconTypeCompany, _
                                                   sParentCompany)
        If oParentNode Is Nothing Then
            Dim oGrandParentNode As TreeNode
            Dim sParent As String
            sParent = GetParentCompany(sParentCompany)
            ' Must run before the FindTreeNode below, otherwise a grandparent missing from the
            ' tree would be found as Nothing. Example: for a chain Sub under Mid under Top, with
            ' only the root present, a call for Mid first recurses on Top, whose parent is
            ' '_Root_'. It adds Top under the root and then adds Mid under Top.
            EnsureParentInTree(sParent)
            If sParent = "_Root_" Then
                oGrandParentNode = oRootNode
            Else
                oGrandParentNode = FindTreeNode(oRootNode, ciIconTypeCompany, sParent)
            End If
            oParentNode = AddTreeNode(oGrandParentNode, ciIconTypeCompany, sParentCompany, _
                                                 sParentCompany)
        End If
        oParentNode = Nothing
    End Sub

    ''' <summary>
    ''' Loads the contact by Oid and returns its CompanyName. An Oid that fails to load shows a
    ''' message and returns an empty string, and the contact is disposed in Finally on both paths.
    ''' </summary>
    Public Function GetCompanyNameByID(ByVal lOID As Integer) As String
        Dim sCompany As String = ""
        Dim oCo As Contact = Nothing

        Try
            oCo = pOLA.GetItemFromOid(lOID, ItemType.Contact)
            sCompany = oCo.CompanyName
        Catch ex As Exception
            MsgBox("Error finding company " & lOID & ": " & ex.Message)
        Finally
            If Not oCo Is Nothing Then oCo.Dispose()
            oCo = Nothing
        End Try

        Return sCompany
    End Function

    ''' <summary>
    ''' Returns the Oid of the company entry (CompanyName and FileAs both equal to the name), or 0
    ''' when none is found or the lookup throws. The name first goes through GetStringNoNumber, the
    ''' same helper this module applies to node texts before appending a ' (n)' count to them.
    ''' </summary>
    Public Function GetCompanyID( _
          ByVal sName As String) _
       As Integer

        Dim oCo As Contact = Nothing
        ' Assigning to the function name sets the result. Because there is no Return statement, 0
        ' is what callers get on every path where no entry is found.
        GetCompanyID = 0

        Try
            Dim sCompanyName As String = GetStringNoNumber(sName)
            Dim sRestrict As String
            Dim sQt As String = Chr(34)
            sRestrict = "[CompanyName] = " & sQt & sCompanyName & sQt & _
                      " And [FileAs]=" & sQt & sCompanyName & sQt
            ' A result of Nothing leaves the return value at 0.
            oCo = pOLA.Contacts.Items.Find(sRestrict)
            If Not oCo Is Nothing Then
                GetCompanyID = oCo.Oid
            End If
        Catch ex As Exception
            MsgBox("Error finding company: " & ex.Message)
        Finally
            If Not oCo Is Nothing Then oCo.Dispose()
            oCo = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns an existing company's Oid, or creates a company entry and returns the new Oid; 0
    ''' means creation failed. The new entry has empty first and last names and a FileAs equal to
    ''' the company name, which is the shape GetCompanyID, GetParentCompany and GetContactID search
    ''' for.
    ''' </summary>
    Public Function CreateCompanyAsNeeded(ByVal sName As String) As Integer

        Dim lOID As Integer = 0
        Dim oContact As Contact = Nothing

        Try
            lOID = GetCompanyID(sName)
            If lOID <> 0 Then Return lOID
            oContact = pOLA.CreateContact
            ' The pseudo-category nodes are not real categories, so while one of them is selected
            ' the new company gets no category at all.
            If sCurCategory <> csAllCategoriesNode And _
                sCurCategory <> csNoCategoryNode Then
                oContact.Categories = sCurCategory
            Else
                oContact.Categories = ""
            End If
            oContact.CompanyName = sName
            oContact.FirstName = ""
            oContact.LastName = ""
            oContact.FileAs = sName
            oContact.Save()
            lOID = oContact.Oid
        Catch ex As Exception
            MsgBox("Error creating company: " & ex.Message)
        Finally
            If Not oContact Is Nothing Then oContact.Dispose()
            oContact = Nothing
        End Try

        Return lOID
    End Function

    ''' <summary>
    ''' Maps a tree node to a contact Oid. It returns -1 for nodes that stand for no contact, and
    ''' for company nodes the Oid of the company entry, or 0 if none exists yet. Otherwise it
    ''' returns whatever GetLastStringNumber takes from the tag. The expand routines tag person
    ''' nodes as '&lt;parent tag&gt; &lt;Oid&gt;', so the Oid is the last part.
    ''' </summary>
    Public Function GetContactID(ByRef oNode As TreeNode) As Integer

        Dim imgIdx As Integer = oNode.ImageIndex
        ' The '<' test catches pseudo nodes such as '<No Company>', which carries the company
        ' icon, and the two category pseudo nodes.
        If imgIdx = ciIconTypePersonal Or _
            imgIdx = ciIconTypePersGroup Or _
            imgIdx = ciIconTypeCategory Or _
            imgIdx = ciIconTypeDepartment Or _
            imgIdx = ciIconTypeMyprofiles Or _
            Mid(oNode.Text, 1, 1) = "<" Then
            Return -1
        End If

        If imgIdx = ciIconTypeCompany Then
            '
            'Verify we have a NEW company, retrieve it when exists
            '
            Dim oResult As OutlookItemCollection = Nothing
            Dim sName As String
            Dim oCo As Contact = Nothing
            Dim sRestrict As String

            Try
                sName = oNode.Tag
                Dim sQt As String = Chr(34)
                sRestrict = "[CompanyName] = " & sQt & sName & sQt & _
                          " And [FileAs]=" & sQt & sName & sQt
                ' Restrict returns every entry with this name. The first one with both name parts
                ' empty is taken as the company itself, since that is how company entries are
                ' created.
                oResult = pOLA.Contacts.Items.Restrict(sRestrict)
                For Each oCo In oResult
                    If oCo.FirstName = "" And oCo.LastName = "" Then
                        Return oCo.Oid
                    End If
                Next
                ' No nameless match means the node names a company with no entry behind it yet.
                ' Callers see this as 0 rather than -1.
                Return 0
            Catch ex As Exception
                MsgBox("Error finding company " & oNode.Tag)
                Return 0
            Finally
                If Not oResult Is Nothing Then oResult.Dispose()
                oResult = Nothing
            End Try

        End If

        Return GetLastStringNumber(oNode.Tag)
    End Function

    ''' <summary>
    ''' Fills listProfiles with a contact's CONTACT_PROFILES rows, most important first and then by
    ''' name. Each item is keyed by CP_ID and carries the value in its second column. BegProcess and
    ''' EndProcess bracket the work, so it runs only when the process can begin, and EndProcess runs
    ''' in Finally whatever happens.
    ''' </summary>
    Public Sub PopulateProfileList(ByRef listProfiles As ListView, _
                                   ByVal lContactID As Integer, _
                                   ByVal bShowAll As Boolean, _
                                   ByVal bEditable As Boolean)
        If Not BegProcess(ciProcProfileList) Then Exit Sub
        Try
            listProfiles.Items.Clear()
            Dim rs As Recordset = AdoSelect("SELECT * FROM CONTACT_PROFILES " & _
                "WHERE CP_CONTACT_ID=" & lContactID & _
                " ORDER BY CP_IMPORTANCE DESC, CP_NAME")
            Dim iIcon As Integer
            Dim oItem As ListViewItem
            Dim sSubItems(1) As String
            Do While Not rs.EOF
                ' Checked once per row, so a stop request ends the loop between rows; the
                ' recordset is still closed after the loop.
                If ShouldProcessStop(ciProcProfileList) Then Exit Do
                iIcon = GetImportanceIcon(rs.Fields("CP_IMPORTANCE").Value)
                sSubItems(1) = NullVal(rs.Fields("CP_VALUE").Value, "")
                ' Rows with an empty value are dropped unless the caller wants everything or is
                ' editing. NullVal is given '' as its fallback, so a database null counts as empty
                ' here.
                If bShowAll Or bEditable Or Len(sSubItems(1)) > 0 Then
                    oItem = NewListViewItem(rs.Fields("CP_ID").Value, _
                        rs.Fields("CP_NAME").Value, iIcon, sSubItems)
                    listProfiles.Items.Add(oItem)
                    ' DoEvents after each added item lets queued UI events run, so the form keeps
                    ' painting during a long list.
                    System.Windows.Forms.Application.DoEvents()
                End If
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
            oItem = Nothing
            sSubItems = Nothing
        Catch ex As Exception
            MsgBox("Error populating custom data list: " & ex.Message)
        Finally
            EndProcess(ciProcProfileList)
        End Try
    End Sub

    ''' <summary>
    ''' Same shape as PopulateProfileList, but it lists a template's detail rows with the importance
    ''' text in the second column, and every row is shown.
    ''' </summary>
    Public Sub PopulateTemplateDetails(ByRef listProfiles As ListView, _
                                       ByVal lTemplateID As Integer)
        If Not BegProcess(ciProcTemplateDetails) Then Exit Sub
        Try
            listProfiles.Items.Clear()
            Dim rs As Recordset = AdoSelect("SELECT * FROM CONTACT_TEMPLATE_DETAILS " & _
                "WHERE CTD_TEMPLATE_ID=" & lTemplateID & _
                " ORDER BY CTD_IMPORTANCE DESC, CTD_NAME")
            ' Exit Sub inside the Try still runs the Finally, so EndProcess is called and the
            ' process is released.
            If rs Is Nothing Then Exit Sub
            Dim iIcon As Integer
            Dim oItem As ListViewItem
            Dim sSubItems(1) As String
            Do While Not rs.EOF
                If ShouldProcessStop(ciProcTemplateDetails) Then Exit Do
                iIcon = GetImportanceIcon(rs.Fields("CTD_IMPORTANCE").Value)
                sSubItems(1) = GetImportanceText(rs.Fields("CTD_IMPORTANCE").Value)
                oItem = NewListViewItem(rs.Fields("CTD_ID").Value, _
                    rs.Fields("CTD_NAME").Value, iIcon, sSubItems)
                listProfiles.Items.Add(oItem)
                System.Windows.Forms.Application.DoEvents()
                rs.MoveNext()
            Loop
            rs.Close()
            rs = Nothing
            oItem = Nothing
            sSubItems = Nothing
        Catch ex As Exception
            MsgBox("Error populating features list: " & ex.Message)
        Finally
            EndProcess(ciProcTemplateDetails)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a recurring appointment's pattern can overlap the range. It returns False
    ''' when the pattern ended before dtDate1 or starts after dtDate2, and True otherwise, including
    ''' when a pattern date fails IsDateOk. DateValue drops the time of day, so both comparisons are
    ''' by whole day.
    ''' </summary>
    Private Function CheckAppRecurrence(ByRef pItem As Appointment, _
                                        ByVal dtDate1 As Date, _
                                        ByVal dtDate2 As Date) As Boolean
        Dim bResult As Boolean = True
        Dim oPattern As RecurrencePattern = pItem.RecurrencePattern
        If IsDateOk(oPattern.PatternEndDate) And _
            DateValue(oPattern.PatternEndDate) < dtDate1 Then
            bResult = False
        ElseIf IsDateOk(oPattern.PatternStartDate) And _
            DateValue(oPattern.PatternStartDate) > dtDate2 Then
            bResult = False
        End If
        oPattern = Nothing
        Return bResult
    End Function

    ''' <summary>
    ''' Lists the calendar items that fall within the chosen range and whose display name contains
    ''' sFilter. Each item is shown by default, then hidden if it ended before dDate (when
    ''' bUseFromDate) or starts after dDate2 (when bUseToDate). It is shown again if it recurs and
    ''' its pattern still reaches the range.
    ''' </summary>
    Public Sub PopulateDateAppointsList(ByRef lst As ListView, _
                                        ByVal dDate As Date, _
                                        ByVal dDate2 As Date, _
                                        ByRef sFilter As String, _
                                        ByVal bUseFromDate As Boolean, _
                                        ByVal bUseToDate As Boolean)
        Dim bShow As Boolean
        Dim iIcon As Integer
        Dim oItem As ListViewItem
        Dim pItem As Appointment
        Dim sName As String
        Dim sSubItems() As String

        If Not BegProcess(ciProcDateAppointsList) Then Exit Sub
        pItem = Nothing
        Try
            lst.Items.Clear()
            ' Only indexes 1 and 2 are filled in this method; they hold the start and end text.
            ReDim sSubItems(2)
            For Each pItem In pOLA.Calendar.Items
                If ShouldProcessStop(ciProcDateAppointsList) Then Exit For
                sName = GetAppointName(pItem)
                iIcon = GetAppointIcon(pItem)
                bShow = True
                ' Example: with only bUseFromDate set, an appointment that ended the day before
                ' dDate is hidden here. If it recurs with no valid pattern end date and a pattern
                ' start not after dDate2, CheckAppRecurrence returns True and the item is shown
                ' again.
                If bUseFromDate And IsDateOk(pItem.End) And _
                    DateValue(pItem.End) < dDate Then
                    bShow = False
                ElseIf bUseToDate And IsDateOk(pItem.Start) And _
                    DateValue(pItem.Start) > dDate2 Then
                    bShow = False
                End If
                ' And and AndAlso share one precedence level and bind left to right, so
                ' CheckAppRecurrence is only called for recurring items that are currently hidden.
                If Not bShow And pItem.IsRecurring AndAlso _
                    CheckAppRecurrence(pItem, dDate, dDate2) Then
                    bShow = True
                End If
                ' The name filter is applied last and can hide any item, recurring or not; an
                ' empty filter hides nothing. CompareMethod.Text makes the match ignore case.
                If bShow AndAlso (sFilter <> "" And _
                    InStr(1, sName, sFilter, CompareMethod.Text) = 0) Then
                    bShow = False
                End If
                If bShow Then
                    If IsDateOk(pItem.Start) Then
                        sSubItems(1) = GetGeneralDate(pItem.Start, True)
                    Else
                        sSubItems(1) = ""
                    End If
                    If IsDateOk(pItem.End) Then
                        sSubItems(2) = GetGeneralDate(pItem.End, True)
                    Else
                        sSubItems(2) = ""
                    End If
                    ' The item is keyed by the appointment's Oid.
                    oItem = NewListViewItem(pItem.Oid, sName, iIcon, sSubItems)
                    lst.Items.Add(oItem)
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
            oItem = Nothing
            sSubItems = Nothing
        Catch ex As Exception
            MsgBox("Error populating appointments list: " & ex.Message)
        Finally
            EndProcess(ciProcDateAppointsList)
        End Try
    End Sub

    ''' <summary>
    ''' Same test as CheckAppRecurrence, applied to a task's recurrence pattern.
    ''' </summary>
    Private Function CheckTaskRecurrence(ByRef pItem As Task, _
                                         ByVal dtDate1 As Date, _
                                         ByVal dtDate2 As Date) As Boolean
        Dim bResult As Boolean = True
        Dim oPattern As RecurrencePattern = pItem.RecurrencePattern
        If IsDateOk(oPattern.PatternEndDate) And _
            DateValue(oPattern.PatternEndDate) < dtDate1 Then
            bResult = False
        ElseIf IsDateOk(oPattern.PatternStartDate) And _
            DateValue(oPattern.PatternStartDate) > dtDate2 Then
            bResult = False
        End If
        oPattern = Nothing
        Return bResult
    End Function

    ''' <summary>
    ''' Task version of PopulateDateAppointsList. A task is out of range if its due date is before
    ''' dDate or its start date is after dDate2. Recurring tasks get a second chance through
    ''' CheckTaskRecurrence, and the name filter applies last.
    ''' </summary>
    Public Sub PopulateDateTasksList(ByRef lst As ListView, _
                                     ByVal dDate As Date, _
                                     ByVal dDate2 As Date, _
                                     ByRef sFilter As String, _
                                     ByVal bUseFromDate As Boolean, _
                                     ByVal bUseToDate As Boolean)
        Dim bShow As Boolean
        Dim iIcon As Integer
        Dim oItem As ListViewItem
        Dim pItem As Task
        Dim sName As String
        Dim sSubItems() As String

        If Not BegProcess(ciProcDateTasksList) Then Exit Sub
        pItem = Nothing
        Try
            lst.Items.Clear()
            ReDim sSubItems(2)
            For Each pItem In pOLA.Tasks.Items
                If ShouldProcessStop(ciProcDateTasksList) Then Exit For
                sName = GetTaskName(pItem)
                iIcon = GetTaskIcon(pItem)
                bShow = True
                If bUseFromDate And IsDateOk(pItem.DueDate) And _
                    DateValue(pItem.DueDate) < dDate Then
                    bShow = False
                ElseIf bUseToDate And IsDateOk(pItem.StartDate) And _
                    DateValue(pItem.StartDate) > dDate2 Then
                    bShow = False
                End If
                If Not bShow And pItem.IsRecurring AndAlso _
                    CheckTaskRecurrence(pItem, dDate, dDate2) Then
                    bShow = True
                End If
                If bShow AndAlso (sFilter <> "" And _
                    InStr(1, sName, sFilter, CompareMethod.Text) = 0) Then
                    bShow = False
                End If
                If bShow Then
                    ' Dates that fail IsDateOk show as empty columns instead of being formatted.
                    If IsDateOk(pItem.StartDate) Then
                        sSubItems(1) = GetGeneralDate(pItem.StartDate, False)
                    Else
                        sSubItems(1) = ""
                    End If
                    If IsDateOk(pItem.DueDate) Then
                        sSubItems(2) = GetGeneralDate(pItem.DueDate, False)
                    Else
                        sSubItems(2) = ""
                    End If
                    oItem = NewListViewItem(pItem.Oid, sName, iIcon, sSubItems)
                    lst.Items.Add(oItem)
                    System.Windows.Forms.Application.DoEvents()
                End If
            Next
            oItem = Nothing
            sSubItems = Nothing
        Catch ex As Exception
            MsgBox("Error populating tasks list: " & ex.Message)
        Finally
            EndProcess(ciProcDateTasksList)
        End Try
    End Sub

    ''' <summary>
    ''' Counts contacts that have this CompanyName but a different FileAs, which leaves out the
    ''' company's own entry. Returns 0 after an error, and the count is returned as an Object.
    ''' </summary>
    Public Function GetEmployeesCount(ByRef sCompanyName As String) As Object
        Dim oCount As Object = 0
        Dim oResults As OutlookItemCollection = Nothing

        Try
            Dim sRestrict As String
            Dim sQt As String = Chr(34)
            sRestrict = "[CompanyName] = " & sQt & sCompanyName & sQt & _
                      " And [FileAs] <> " & sQt & sCompanyName & sQt
            oResults = pOLA.Contacts.Items.Restrict(sRestrict)
            oCount = oResults.Count
        Catch ex As Exception
            MsgBox("Error getting employees count: " & ex.Message)
        Finally
            If Not oResults Is Nothing Then oResults.Dispose()
            oResults = Nothing
        End Try

        Return oCount
    End Function

    ''' <summary>
    ''' Prefixes the address with 'mailto:' and passes the resulting URL to ShellExec with an empty
    ''' second argument. Errors are shown in a message, not raised.
    ''' </summary>
    Public Sub SendNewMail(ByRef sEmail As String)
        Dim sUrl As String
        Try
            sUrl = "mailto:" & sEmail
            ShellExec(sUrl, "")
        Catch ex As Exception
            MsgBox("Error sending mail to " & sEmail & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one name/value row unless it should be hidden. The stored option for the display name
    ''' is a bit mask: bit 1 hides the field for people, bit 2 for companies. The mode flags then
    ''' override it. Editing with show-all forces every row visible. Read-only with show-all shows
    ''' exactly the rows that have a value. Read-only without show-all hides empty rows and
    ''' otherwise follows the option.
    ''' </summary>
    Private Sub SetDetailsItem(ByRef lst As ListView, _
                               ByVal bCompany As Boolean, _
                               ByVal bShowAll As Boolean, _
                               ByVal bEditable As Boolean, _
                               ByVal sID As String, _
                               ByVal sName As String, _
                               ByVal sValue As String)
        Dim bHasValue As Boolean
        Dim iHidden As Integer
        Dim iIcon As Integer = 0
        iHidden = 0
        Dim oItem As ListViewItem
        Dim sOption As String
        Dim sSubItems(1) As String

        sOption = GetOption(sName)
        If Len(sOption) > 0 Then
            ' CInt throws on a non-numeric option. The exception reaches PopulateDetailsList's
            ' handler, which reports it and stops filling the list.
            iHidden = CInt(sOption)
            ' Example: option '3' gives 3 And 2 = 2 for a company and 3 And 1 = 1 for a person, so
            ' it hides the field in both cases; option '2' hides it only for companies. Any
            ' non-zero result counts as hidden.
            If bCompany Then
                iHidden = iHidden And 2
            Else
                iHidden = iHidden And 1
            End If
        End If

        bHasValue = True
        If Len(sValue) = 0 Then bHasValue = False

        ' Editing without show-all keeps the option's choice, so a field hidden by its option is
        ' not offered even when it has a value.
        If bEditable Then
            If bShowAll Then iHidden = 0
        ElseIf bShowAll Then
            If bHasValue Then
                iHidden = 0
            Else
                iHidden = 1
            End If
        ElseIf Not bHasValue Then
            iHidden = 1
        End If

        If iHidden = 0 Then
            sSubItems(1) = sValue
            oItem = NewListViewItem(sID, sName, iIcon, sSubItems)
            lst.Items.Add(oItem)
            sSubItems = Nothing
            oItem = Nothing
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Fills the details list for one contact, choosing rows by bCompany. People get name,
    ''' category, group, dates, job and home fields. Companies get parent company, category and
    ''' group, and their home fields are relabelled as 'Second' ones. The display names must match
    ''' those in PopulateOptionsList, because GetOption is looked up by them.
    ''' </summary>
    Public Sub PopulateDetailsList(ByRef lst As ListView, _
                                   ByRef pItem As Contact, _
                                   ByVal bCompany As Boolean, _
                                   ByVal bShowAll As Boolean, _
                                   ByVal bEditable As Boolean)
        If Not BegProcess(ciProcDetailsList) Then Exit Sub
        Try
            Dim sValue As String
            Dim oParent As Object

            lst.Items.Clear()
            If Not bCompany Then
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "FirstName", "First Name", pItem.FirstName)
                ' Exit Try jumps straight to Finally, so a stop request between rows still
                ' releases the process.
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "LastName", "Last Name", pItem.LastName)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Categories", "Category", pItem.Categories)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                ' The group is looked up together with sCurCategory; an ID of 0 is shown as an
                ' empty value.
                Dim lGrID As Integer = GetContactGroup(pItem.Oid, sCurCategory)
                If lGrID <> 0 Then
                    sValue = GetGroupName(lGrID)
                Else
                    sValue = ""
                End If
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "PersonalGroup", "Group", sValue)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                ' A birthday that fails IsDateOk becomes an empty string, which both read-only
                ' modes of SetDetailsItem hide.
                sValue = IIf(IsDateOk(pItem.Birthday), Format(pItem.Birthday, "Short Date"), "")
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Birthday", "Birthday", sValue)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "JobTitle", "Job Title", pItem.JobTitle)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Department", "Department", pItem.Department)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            End If
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "CompanyName", "Company Name", pItem.CompanyName)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            If bCompany Then
                ' '_Root_' means no parent, so it is blanked before display. An empty parent name
                ' is also what SetParentCompany takes as removing the link.
                oParent = GetParentCompany(pItem.CompanyName)
                If oParent = "_Root_" Then oParent = ""
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "ParentCompany", "Parent Company", oParent)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Categories", "Category", pItem.Categories)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                Dim lGrID As Integer = GetContactGroup(pItem.Oid, sCurCategory)
                If lGrID <> 0 Then
                    sValue = GetGroupName(lGrID)
                Else
                    sValue = ""
                End If
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "PersonalGroup", "Group", sValue)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            End If
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessTelephoneNumber", "Phone Number", pItem.BusinessTelephoneNumber)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessFaxNumber", "Fax Number", pItem.BusinessFaxNumber)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Email1Address", "Email Address", pItem.Email1Address)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessAddressStreet", "Street", pItem.BusinessAddressStreet)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessAddressCity", "City", pItem.BusinessAddressCity)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessAddressPostalCode", "Postal Code", pItem.BusinessAddressPostalCode)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            SetDetailsItem(lst, bCompany, bShowAll, bEditable, "BusinessAddressState", "State", pItem.BusinessAddressState)
            If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            If bCompany Then
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeTelephoneNumber", "Second Phone", pItem.HomeTelephoneNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeFaxNumber", "Second Fax", pItem.HomeFaxNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Email2Address", "Second Email", pItem.Email2Address)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            Else
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeTelephoneNumber", "Home Phone", pItem.HomeTelephoneNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeFaxNumber", "Home Fax", pItem.HomeFaxNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Email2Address", "Home Email", pItem.Email2Address)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            End If
            If Not bCompany Then
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "MobileTelephoneNumber", "Mobile Phone", pItem.MobileTelephoneNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "CarTelephoneNumber", "Car Phone", pItem.CarTelephoneNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "PagerNumber", "Pager", pItem.PagerNumber)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Spouse", "Spouse", pItem.Spouse)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Children", "Children", pItem.Children)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                sValue = IIf(IsDateOk(pItem.Anniversary), Format(pItem.Anniversary, "Short Date"), "")
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "Anniversary", "Anniversary", sValue)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeAddressStreet", "Home Street", pItem.HomeAddressStreet)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeAddressCity", "Home City", pItem.HomeAddressCity)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeAddressPostalCode", "Home Postal Code", pItem.HomeAddressPostalCode)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
                SetDetailsItem(lst, bCompany, bShowAll, bEditable, "HomeAddressState", "Home State", pItem.HomeAddressState)
                If ShouldProcessStop(ciProcDetailsList) Then Exit Try
            End If
        Catch ex As Exception
            MsgBox("Error populating details list: " & ex.Message)
        Finally
            EndProcess(ciProcDetailsList)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one checkbox row for the options list. The row is checked when the stored option does
    ''' not hide the field for this kind of contact, using the same bit test as SetDetailsItem.
    ''' sSubItems has one element that is never filled, since no value column is shown.
    ''' </summary>
    Private Sub SetOptionItem(ByRef lst As ListView, _
                              ByVal bCompany As Boolean, _
                              ByVal sID As String, _
                              ByVal sName As String)
        Dim iHidden As Integer
        Dim iIcon As Integer = 0
        iHidden = 0
        Dim oItem As ListViewItem
        Dim sOption As String
        Dim sSubItems(0) As String

        sOption = GetOption(sName)
        If Len(sOption) > 0 Then
            iHidden = CInt(sOption)
            If bCompany Then
                iHidden = iHidden And 2
            Else
                iHidden = iHidden And 1
            End If
        End If

        oItem = NewListViewItem(sID, sName, iIcon, sSubItems)
        If iHidden = 0 Then
            oItem.Checked = True
        Else
            oItem.Checked = False
        End If
        lst.Items.Add(oItem)
        oItem = Nothing
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists the same fields as PopulateDetailsList, in the same order and with the same display
    ''' names, so each checkbox edits the option that SetDetailsItem later reads. Names shared by
    ''' both kinds, such as 'Category' or 'Group', are told apart for people and companies by the
    ''' bit SetOptionItem tests.
    ''' </summary>
    Public Sub PopulateOptionsList(ByRef lst As ListView, ByVal bCompany As Boolean)
        If Not BegProcess(ciProcOptionsList) Then Exit Sub
        Try
            lst.Items.Clear()
            If Not bCompany Then
                SetOptionItem(lst, bCompany, "FirstName", "First Name")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "LastName", "Last Name")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Categories", "Category")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "PersonalGroup", "Group")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Birthday", "Birthday")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "JobTitle", "Job Title")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Department", "Department")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            End If
            SetOptionItem(lst, bCompany, "CompanyName", "Company Name")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            If bCompany Then
                SetOptionItem(lst, bCompany, "ParentCompany", "Parent Company")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Categories", "Category")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "PersonalGroup", "Group")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            End If
            SetOptionItem(lst, bCompany, "BusinessTelephoneNumber", "Phone Number")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "BusinessFaxNumber", "Fax Number")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "Email1Address", "Email Address")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "BusinessAddressStreet", "Street")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "BusinessAddressCity", "City")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "BusinessAddressPostalCode", "Postal Code")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            SetOptionItem(lst, bCompany, "BusinessAddressState", "State")
            If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            If bCompany Then
                SetOptionItem(lst, bCompany, "HomeTelephoneNumber", "Second Phone")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeFaxNumber", "Second Fax")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Email2Address", "Second Email")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            Else
                SetOptionItem(lst, bCompany, "HomeTelephoneNumber", "Home Phone")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeFaxNumber", "Home Fax")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Email2Address", "Home Email")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            End If
            If Not bCompany Then
                SetOptionItem(lst, bCompany, "MobileTelephoneNumber", "Mobile Phone")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "CarTelephoneNumber", "Car Phone")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "PagerNumber", "Pager")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Spouse", "Spouse")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Children", "Children")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "Anniversary", "Anniversary")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeAddressStreet", "Home Street")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeAddressCity", "Home City")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeAddressPostalCode", "Home Postal Code")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
                SetOptionItem(lst, bCompany, "HomeAddressState", "Home State")
                If ShouldProcessStop(ciProcOptionsList) Then Exit Try
            End If
        Catch ex As Exception
            MsgBox("Error populating options list: " & ex.Message)
        Finally
            EndProcess(ciProcOptionsList)
        End Try
    End Sub

    ''' <summary>
    ''' Gives a contact that has no CONTACT_PROFILES rows a starting set copied from one of three
    ''' common templates. The template is chosen by whether the contact is a company, is personal by
    ''' IsPersonal, or neither. Contacts that already have any profile row are left untouched, and
    ''' nothing is added if the template name has no CONTACT_TEMPLATES row.
    ''' </summary>
    Public Sub SetupCommonProfile(ByRef pItem As Contact, ByVal bCompany As Boolean)
        Dim rsProf As Recordset
        Dim rsDet As Recordset = Nothing
        rsProf = Nothing

        Try
            Dim lTemplateID As Integer
            Dim sSQL As String

            If bCompany Then
                ' The chosen template name is stored in sCurTemplate, so it stays set after this
                ' call, besides being used in the query below.
                sCurTemplate = "Common Company Profile"
            ElseIf IsPersonal(pItem) Then
                sCurTemplate = "Common Personal Profile"
            Else
                sCurTemplate = "Common Professional Profile"
            End If

            rsProf = AdoCreateRS()
            sSQL = "SELECT * FROM CONTACT_PROFILES WHERE CP_CONTACT_ID=" & pItem.Oid
            ' Opened with optimistic locking so rows can be added to it. The same recordset both
            ' shows whether the contact has profiles and receives the new rows.
            rsProf.Open(sSQL, GetAdoCon(), LockType.Optimistic, CommandType.Text)
            If rsProf.EOF Then
                sSQL = "SELECT CT_ID FROM CONTACT_TEMPLATES WHERE CT_NAME='" & sCurTemplate & "'"
                ' A result of 0 is treated as no such template, and nothing is copied.
                lTemplateID = AdoGetFirstField(sSQL)
                If lTemplateID <> 0 Then
                    sSQL = "SELECT * FROM CONTACT_TEMPLATE_DETAILS WHERE CTD_TEMPLATE_ID=" & lTemplateID
                    rsDet = AdoSelect(sSQL)
                    Do While Not rsDet.EOF
                        ' Rows whose CTD_DEPR is true are skipped. AdoFind then stops a second
                        ' profile row being added for the same detail ID within this run.
                        If Not CBool(rsDet.Fields("CTD_DEPR").Value) Then
                            If Not AdoFind(rsProf, "CP_DETAIL_ID", rsDet.Fields("CTD_ID").Value) Then
                                rsProf.AddNew()
                                ' Each new row gets its own ID from AdoGetID and copies the
                                ' template's name, type, format, importance, default value and
                                ' URL, stamped with the current time.
                                rsProf.Fields("CP_ID").Value = AdoGetID("CONTACT_PROFILES")
                                rsProf.Fields("CP_CONTACT_ID").Value = pItem.Oid
                                rsProf.Fields("CP_DETAIL_ID").Value = rsDet.Fields("CTD_ID").Value
                                rsProf.Fields("CP_NAME").Value = rsDet.Fields("CTD_NAME").Value
                                rsProf.Fields("CP_TYPE").Value = rsDet.Fields("CTD_TYPE").Value
                                rsProf.Fields("CP_FORMAT").Value = rsDet.Fields("CTD_FORMAT").Value
                                rsProf.Fields("CP_IMPORTANCE").Value = rsDet.Fields("CTD_IMPORTANCE").Value
                                rsProf.Fields("CP_VALUE").Value = rsDet.Fields("CTD_DEF_VALUE").Value
                                rsProf.Fields("CP_DATE").Value = Now
                                rsProf.Fields("CP_URL").Value = rsDet.Fields("CTD_URL").Value
                                rsProf.Update()
                            End If
                        End If
                        rsDet.MoveNext()
                    Loop
                    rsDet.Close()
                    rsDet = Nothing
                End If
            End If
        Catch ex As Exception
            MsgBox("Error applying common template: " & ex.Message)
        Finally
            If Not rsProf Is Nothing Then
                rsProf.Close()
                rsProf.Dispose()
            End If
            rsProf = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resets the list to three columns: Subject at 70% of the control width, Date at 29%, and a
    ''' zero-width ID column. It then reads the contact's first email address and returns early when
    ''' that is empty. Example: a 240-pixel list gets 168 and 70 (240 × 2.9 / 10 = 69.6, rounded by
    ''' CInt).
    ''' </summary>
    Public Sub PopulateMailsList(ByRef lst As ListView, ByVal lOID As Integer, ByRef sFilter As String)
        Try
            lst.Columns.Clear()
            lst.Items.Clear()
            lst.Columns.Add("Subject", CInt(lst.Width * 7 / 10), HorizontalAlignment.Left)
            lst.Columns.Add("Date", CInt(lst.Width * 2.9 / 10), HorizontalAlignment.Left)
            lst.Columns.Add("ID", 0, HorizontalAlignment.Left)

            Dim sEmail As String
            Dim oContact As Contact = Nothing
            Try
                oContact = pOLA.GetItemFromOid(lOID, ItemType.Contact)
                sEmail = oContact.Email1Address
                ' Exit Sub from inside the inner Try still runs its Finally, so the contact is
                ' disposed.
                If sEmail = "" Then Exit Sub
            Catch ex As Exception
                MsgBox("Error finding contact " & lOID & ": " & ex.Message)
            Finally
                If Not oContact Is Nothing Then oContact.Dispose()
                oContact = Nothing
            End Try
        Catch ex As Exception
            MsgBox("Error populating mails list: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies two tests in order, the selected category in sCurCategory and then the free-text
    ''' filter. '&lt;All Categories&gt;' or an empty sCurCategory means no category test, and
    ''' '&lt;No Category&gt;' needs an empty Categories string. Any other value must equal one entry
    ''' of the contact's comma-separated category list.
    ''' </summary>
    Public Function IsContactShown(ByRef pItem As Contact, ByRef sFilter As String) As Boolean
        Dim bFound As Boolean = False

        If sCurCategory <> csAllCategoriesNode Then
            If sCurCategory = csNoCategoryNode Then
                If pItem.Categories <> "" Then Return False
            ElseIf Len(sCurCategory) > 0 And Array.IndexOf(Split(Replace(pItem.Categories, ", ", ","), ","), sCurCategory) < 0 Then
                Return False
            End If
        End If

        ' The filter is then matched, ignoring case, against company, department, names, job
        ' title, email addresses, several phone and fax numbers, and the body. The first field
        ' that contains it is enough.
        If sFilter = "" Then
            Return True
        Else
            If InStr(1, pItem.CompanyName, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Department, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.FirstName, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.LastName, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.JobTitle, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Email1Address, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.BusinessTelephoneNumber, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.BusinessFaxNumber, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.HomeTelephoneNumber, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.MobileTelephoneNumber, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.CarTelephoneNumber, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Email2Address, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Body, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            End If
            Return bFound
        End If
    End Function

    ''' <summary>
    ''' Matches the filter, ignoring case, against the subject and then the body; an empty filter
    ''' shows everything.
    ''' </summary>
    Public Function IsAppointmentShown(ByRef pItem As Appointment, ByRef sFilter As String) As Boolean
        Dim bFound As Boolean = False

        If sFilter = "" Then
            Return True
        Else
            If InStr(1, pItem.Subject, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Body, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            End If
            Return bFound
        End If
    End Function

    ''' <summary>
    ''' Task version of IsAppointmentShown, using the same two fields.
    ''' </summary>
    Public Function IsTaskShown(ByRef pItem As Task, ByRef sFilter As String) As Boolean
        Dim bFound As Boolean = False

        If sFilter = "" Then
            Return True
        Else
            If InStr(1, pItem.Subject, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            ElseIf InStr(1, pItem.Body, sFilter, CompareMethod.Text) > 0 Then
                bFound = True
            End If
            Return bFound
        End If
    End Function

    ''' <summary>
    ''' Without a filter, the list comes from the first non-empty source:
    ''' clsSysAPI.GetValidSysCategories, then pOLA.Categories, then a scan of every contact. With a
    ''' filter, it always scans and keeps only categories of contacts that IsContactShown accepts.
    ''' The result is sorted and may contain an empty string from contacts with no categories, which
    ''' ProfilesTreeInit skips.
    ''' </summary>
    Public Function GetAvailableCategories(ByVal sFilter As String) As ArrayList
        Dim lstCats As New ArrayList
        Dim oCo As Contact
        Dim oItems As OutlookItemCollection
        Dim sCats() As String
        Dim bHasCats As Boolean

        If Len(sFilter) = 0 Then
            lstCats.AddRange(clsSysAPI.GetValidSysCategories())
            If lstCats.Count > 0 Then
                lstCats.Sort()
                Return lstCats
            End If
            bHasCats = True
            sCats = pOLA.Categories
            If sCats Is Nothing Then
                bHasCats = False
            ElseIf sCats.Length = 0 Then
                bHasCats = False
            End If
            If bHasCats Then
                lstCats.AddRange(sCats)
                lstCats.Sort()
                Return lstCats
            End If
        End If

        oItems = Nothing
        oCo = Nothing
        Dim i As Integer
        Try
            oItems = pOLA.Contacts.Items
            For Each oCo In oItems
                ' The stop check uses the tree-building process, the one ProfilesTreeInit holds
                ' while calling this.
                If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                ' Splitting an empty Categories string yields one empty entry. The Trim below
                ' removes the space after each comma, so 'A, B' gives 'A' and 'B'.
                sCats = Split(oCo.Categories, ",")
                For i = LBound(sCats) To UBound(sCats)
                    sCats(i) = Trim(sCats(i))
                    ' The Contains check runs first, so IsContactShown is only evaluated for
                    ' categories not yet collected. IsContactShown also applies sCurCategory, so
                    ' with a filter only contacts passing the current category contribute.
                    If Not lstCats.Contains(sCats(i)) Then
                        If Len(sFilter) = 0 Then
                            lstCats.Add(sCats(i))
                        ElseIf IsContactShown(oCo, sFilter) Then
                            lstCats.Add(sCats(i))
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            MsgBox("Error getting categories: " & ex.Message)
        End Try

        lstCats.Sort()
        Return lstCats
    End Function

    ''' <summary>
    ''' Maps each child company Oid to its parent Oid from CHILD_COMPANIES, reading every row when
    ''' lParID is 0 or only the children of lParID otherwise. When a company appears in several
    ''' rows, the first row read wins, and a stop request returns a partial map.
    ''' </summary>
    Private Function ReadCompanyParents(ByVal lParID As Integer) As Hashtable
        Dim rs As Recordset
        Dim hmResult As New Hashtable
        Dim lCoID As Integer
        Dim lParentID As Integer
        Dim sSQL As String

        If lParID = 0 Then
            sSQL = "select * from CHILD_COMPANIES"
        Else
            sSQL = "select * from CHILD_COMPANIES where CCO_PARENT_ID = " & lParID
        End If
        rs = AdoSelect(sSQL)
        Do While Not rs.EOF
            If ShouldProcessStop(ciProcTreeProfile) Then Exit Do
            lCoID = rs.Fields("CCO_COMPANY_ID").Value
            lParentID = rs.Fields("CCO_PARENT_ID").Value
            If Not hmResult.ContainsKey(lCoID) Then
                hmResult.Add(lCoID, lParentID)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Return hmResult
    End Function

    ''' <summary>
    ''' Maps group ID to name for the personal groups of one category. Single quotes in the category
    ''' are doubled so the SQL literal stays intact; for example, Sales'X is written as 'Sales''X'.
    ''' </summary>
    Public Function ReadGroupNames(ByVal sCategory As String) As Hashtable
        Dim rs As Recordset
        Dim hmResult As New Hashtable
        Dim lGrID As Integer
        Dim sName As String
        Dim sSQL As String = "select * from PERSONAL_GROUPS where PG_CATEGORY = '" & _
            Replace(sCategory, "'", "''") & "'"

        rs = AdoSelect(sSQL)
        Do While Not rs.EOF
            lGrID = rs.Fields("PG_ID").Value
            sName = rs.Fields("PG_NAME").Value
            If Not hmResult.ContainsKey(lGrID) Then
                hmResult.Add(lGrID, sName)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Return hmResult
    End Function

    ''' <summary>
    ''' Same query as ReadGroupNames with the map inverted to name → ID. If two groups in the
    ''' category share a name, the first ID read is kept.
    ''' </summary>
    Public Function ReadGroupNameVals(ByVal sCategory As String) As Hashtable
        Dim rs As Recordset
        Dim hmResult As New Hashtable
        Dim lGrID As Integer
        Dim sName As String
        Dim sSQL As String = "select * from PERSONAL_GROUPS where PG_CATEGORY = '" & _
            Replace(sCategory, "'", "''") & "'"

        rs = AdoSelect(sSQL)
        Do While Not rs.EOF
            lGrID = rs.Fields("PG_ID").Value
            sName = rs.Fields("PG_NAME").Value
            If Not hmResult.ContainsKey(sName) Then
                hmResult.Add(sName, lGrID)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Return hmResult
    End Function

    ''' <summary>
    ''' Maps contact Oid to group ID from CONTACT_PGROUPS, for one group when lGrID is non-zero or
    ''' for every row with a non-zero group when it is 0. In the 0 case, a contact listed under
    ''' several groups keeps only its first row.
    ''' </summary>
    Public Function ReadContactGroups(ByVal lGrID As Integer) As Hashtable
        Dim rs As Recordset
        Dim hmResult As New Hashtable
        Dim lCoID As Integer
        Dim lGroupID As Integer
        Dim sSQL As String

        If lGrID = 0 Then
            sSQL = "select * from CONTACT_PGROUPS where CPG_GROUP_ID <> 0"
        Else
            sSQL = "select * from CONTACT_PGROUPS where CPG_GROUP_ID = " & lGrID
        End If
        rs = AdoSelect(sSQL)
        Do While Not rs.EOF
            lCoID = rs.Fields("CPG_CONTACT_ID").Value
            lGroupID = rs.Fields("CPG_GROUP_ID").Value
            If Not hmResult.ContainsKey(lCoID) Then
                hmResult.Add(lCoID, lGroupID)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        rs = Nothing
        Return hmResult
    End Function

    ''' <summary>
    ''' Checks that making lParentOID the parent of lCompOID would not create a loop. A company
    ''' cannot be its own parent, and the walk up from the proposed parent through the child →
    ''' parent map must not reach lCompOID. Example: with B under A and C under B, making A a child
    ''' of C walks C → B → A, meets A, and is refused.
    ''' </summary>
    Private Function IsParentOk(ByVal lCompOID As Integer, ByVal lParentOID As Integer) As Boolean
        Dim hmParents As Hashtable
        Dim bOk As Boolean

        If lCompOID = lParentOID Then
            bOk = False
        Else
            hmParents = ReadCompanyParents(0)
            bOk = True
            ' The key is held as an Object because it is replaced by each parent value read from
            ' the Hashtable, which are Integers like the keys.
            Dim oID As Object = lParentOID
            Do While hmParents.ContainsKey(oID)
                oID = hmParents(oID)
                If oID = lCompOID Then
                    bOk = False
                    Exit Do
                End If
            Loop
            hmParents.Clear()
            hmParents = Nothing
        End If
        Return bOk
    End Function

    ''' <summary>
    ''' Links company lCompOID under the company named sParentName in CHILD_COMPANIES and returns
    ''' True, or returns False on a loop or an error. An empty name removes the link. An unknown
    ''' parent name is first created as a new company entry, with the current real category if one
    ''' is selected, and then linked.
    ''' </summary>
    Public Function SetParentCompany(ByVal lCompOID As Integer, ByVal sParentName As String) As Boolean
        Dim rs As Recordset
        Dim lParentID As Integer
        Dim oCo As Contact = Nothing
        Dim bResult As Boolean = False

        Try
            Dim sSQL As String
            Dim sRestrict As String
            If Len(sParentName) = 0 Then
                lParentID = 0
            Else
                Dim sQt As String = Chr(34)
                sRestrict = "[CompanyName] = " & sQt & sParentName & sQt & _
                          " And [FileAs]=" & sQt & sParentName & sQt
                oCo = pOLA.Contacts.Items.Find(sRestrict)
                If oCo Is Nothing Then
                    oCo = pOLA.CreateContact
                    oCo.CompanyName = sParentName
                    oCo.FileAs = sParentName
                    If sCurCategory <> csAllCategoriesNode And _
                        sCurCategory <> csNoCategoryNode Then
                        oCo.Categories = sCurCategory
                    Else
                        oCo.Categories = ""
                    End If
                    oCo.Save()
                ElseIf Not IsParentOk(lCompOID, oCo.Oid) Then
                    ' oCo is cleared before Return so the Finally block does not dispose it a
                    ' second time.
                    If Not oCo Is Nothing Then oCo.Dispose()
                    oCo = Nothing
                    Return False
                End If
                lParentID = oCo.Oid
            End If

            If lParentID = 0 Then
                sSQL = "delete from CHILD_COMPANIES where CCO_COMPANY_ID = " & lCompOID
                AdoUpdate(sSQL)
            Else
                sSQL = "select * from CHILD_COMPANIES where CCO_COMPANY_ID = " & lCompOID
                ' AdoSelectDyn gives an updatable recordset. An existing row for the company is
                ' overwritten in place and otherwise one is added, so repeated calls do not add
                ' further rows for this company.
                rs = AdoSelectDyn(sSQL)
                If rs.EOF Then rs.AddNew()
                rs.Fields("CCO_COMPANY_ID").Value = lCompOID
                rs.Fields("CCO_PARENT_ID").Value = lParentID
                rs.Update()
                rs.Close()
                rs = Nothing
            End If
            bResult = True
        Catch ex As Exception
            MsgBox("Error setting parent company: " & ex.Message)
        Finally
            If Not oCo Is Nothing Then oCo.Dispose()
            oCo = Nothing
        End Try

        Return bResult
    End Function

    ''' <summary>
    ''' Rebuilds the tree to one level: a 'My Profiles' root tagged '_Root_', the two
    ''' pseudo-category nodes, then one node per non-empty category from GetAvailableCategories.
    ''' Deeper levels are filled later by the ProfilesTreeExpand routines, which read each node's
    ''' tag. oTree and oRootNode are set only while this runs.
    ''' </summary>
    Public Sub ProfilesTreeInit(ByRef oTreeCtl As TreeView, ByVal sFilter As String)
        '
        'Populate profiles tree
        '
        If Not BegProcess(ciProcTreeProfile) Then Exit Sub
        Try
            oTree = oTreeCtl
            Cursor.Current = Cursors.WaitCursor
            ' BeginUpdate suspends repainting while the nodes are added; the EndUpdate further
            ' down resumes it.
            oTree.BeginUpdate()
            oTree.Nodes.Clear()

            oRootNode = New TreeNode
            oRootNode.Text = "My Profiles"
            oRootNode.ImageIndex = ciIconTypeMyprofiles
            oRootNode.SelectedImageIndex = ciIconTypeMyprofiles
            ' '_Root_' is the same sentinel GetParentCompany returns for a company with no parent.
            oRootNode.Tag = "_Root_"
            oTree.Nodes.Add(oRootNode)
            Application.DoEvents()

            Dim lstCats As ArrayList = GetAvailableCategories(sFilter)

            AddTreeNode(oRootNode, ciIconTypeCategory, csAllCategoriesNode, csAllCategoriesNode)
            AddTreeNode(oRootNode, ciIconTypeCategory, csNoCategoryNode, csNoCategoryNode)
            Dim sCat As String
            For Each sCat In lstCats
                If Len(sCat) > 0 Then
                    AddTreeNode(oRootNode, ciIconTypeCategory, sCat, sCat)
                End If
            Next
            lstCats.Clear()
            lstCats = Nothing

            If Not oRootNode Is Nothing Then
                oTree.SelectedNode = oRootNode
                oRootNode.Expand()
            End If

            System.Windows.Forms.Application.DoEvents()

            If Not oTree Is Nothing Then
                oTree.EndUpdate()
            End If
            Cursor.Current = Cursors.Default
            ' Both module references are dropped after the build, so code that relies on oRootNode
            ' afterwards must set it again.
            oTree = Nothing
            oRootNode = Nothing
        Catch ex As Exception
            MsgBox("Error populating categories: " & ex.Message)
        Finally
            EndProcess(ciProcTreeProfile)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a personal-group node, whose Tag holds the group ID, with the members that pass
    ''' IsContactShown. When iSortByGrp is the company mode, members collapse into one node per
    ''' company name. Otherwise each member becomes a person node tagged '&lt;group ID&gt;
    ''' &lt;Oid&gt;'. The node text then gets the number of children added.
    ''' </summary>
    Public Sub ProfilesTreeExpandPersGroup(ByRef oNode As TreeNode, ByVal sPFilter As String)
        '
        'Populate Company expanded group node
        '
        Dim hmCoID_GrID As Hashtable
        Dim lCnt As Integer
        Dim oCo As Contact
        Dim lstSorted As ArrayList

        If Not BegProcess(ciProcTreeProfile) Then Exit Sub
        lCnt = 0
        oCo = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            ' The Tag string is converted to an Integer here; a tag that is not numeric throws,
            ' and the expand ends in the error handler.
            Dim lGrID As Integer = oNode.Tag
            hmCoID_GrID = ReadContactGroups(lGrID)
            Dim oSorted As New Hashtable
            Dim lCoID As Integer
            For Each lCoID In hmCoID_GrID.Keys
                If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                Try
                    ' A member whose Oid no longer loads, or that fails in any other way, is
                    ' skipped silently and the loop continues.
                    oCo = pOLA.GetItemFromOid(lCoID, ItemType.Contact)
                    If IsContactShown(oCo, sPFilter) Then
                        ' Entries are keyed by display text, so members with the same text, or
                        ' several people in one company in company mode, produce one node.
                        AddSortedContactName(oCo, iSortByGrp, oSorted)
                    End If
                    oCo.Dispose()
                Catch ex As Exception
                End Try
            Next
            lstSorted = New ArrayList
            lstSorted.AddRange(oSorted.Keys)
            lstSorted.Sort()
            Dim sText As String
            For Each sText In lstSorted
                If iSortByGrp = ciSortByCompany Then
                    AddTreeNode(oNode, ciIconTypeCompany, oSorted.Item(sText), sText)
                Else
                    AddTreeNode(oNode, ciIconTypePerson, _
                        oNode.Tag & " " & oSorted.Item(sText), sText)
                End If
                lCnt = lCnt + 1
                System.Windows.Forms.Application.DoEvents()
            Next
            lstSorted.Clear()
            oSorted.Clear()

            ' Example: a node whose text GetStringNoNumber returns as 'Sales' gets 'Sales (3)'
            ' after three children are added.
            oNode.Text = GetStringNoNumber(oNode.Text) & " (" & lCnt & ")"
            Cursor.Current = Cursors.Default
            If Not hmCoID_GrID Is Nothing Then hmCoID_GrID.Clear()
            hmCoID_GrID = Nothing
        Catch ex As Exception
            MsgBox("Error populating group: " & ex.Message)
        Finally
            EndProcess(ciProcTreeProfile)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a company node with, in order, its child companies from CHILD_COMPANIES, one node per
    ''' department among its people, and then the people who have no department. Under '&lt;No
    ''' Company&gt;' it walks all contacts, keeps those with an empty CompanyName, and adds no
    ''' department nodes. When the node sits under a personal group, only that group's members are
    ''' shown. The count covers child companies and person nodes, not departments.
    ''' </summary>
    Public Sub ProfilesTreeExpandCompany(ByRef oNode As TreeNode, ByVal sPFilter As String)
        '
        'Populate company/department expanded company node
        '
        If Not BegProcess(ciProcTreeProfile) Then Exit Sub
        Dim lCnt As Integer = 0
        Dim oCo As Contact = Nothing
        Dim oResults As OutlookItemCollection = Nothing
        Dim bFilterGroup As Boolean = False
        Dim hmCoID_GrIDFlt As Hashtable = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor
            If Not oNode.Parent Is Nothing Then
                Dim oParent As TreeNode = oNode.Parent
                ' A group node's Tag is its ID, set by ProfilesTreeExpandCategory, and is read
                ' back as an Integer below.
                If oParent.ImageIndex = ciIconTypePersGroup Then
                    bFilterGroup = True
                    Dim lGrID As Integer = oParent.Tag
                    hmCoID_GrIDFlt = ReadContactGroups(lGrID)
                End If
                oParent = Nothing
            End If

            ' The child-company lookup needs the company's own entry, which '<No Company>' does
            ' not have.
            If oNode.Tag <> csCompanyUnknownNode Then
                oCo = pOLA.Contacts.Items.Find( _
                    "[CompanyName] = " & Chr(34) & oNode.Tag & Chr(34) & _
                    " and [FileAs] = " & Chr(34) & oNode.Tag & Chr(34))
                If Not oCo Is Nothing Then
                    Dim lstChildNames As New ArrayList
                    Dim hmCoID_ParID As Hashtable = ReadCompanyParents(oCo.Oid)
                    oCo.Dispose()
                    Dim lID As Integer
                    For Each lID In hmCoID_ParID.Keys
                        If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                        Try
                            oCo = pOLA.GetItemFromOid(lID, ItemType.Contact)
                            lstChildNames.Add(oCo.CompanyName)
                            oCo.Dispose()
                        Catch ex As Exception
                            MsgBox("Error finding company " & lID & ": " & ex.Message)
                        End Try
                    Next
                    Dim sTextAdded As String
                    lstChildNames.Sort()
                    For Each sTextAdded In lstChildNames
                        AddTreeNode(oNode, ciIconTypeCompany, sTextAdded, sTextAdded)
                        lCnt = lCnt + 1
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    lstChildNames.Clear()
                    hmCoID_ParID.Clear()
                End If
            End If
            '
            'Create arraylist from contacts
            '
            Dim sQt As String = Chr(34)
            If oNode.Tag <> csCompanyUnknownNode Then
                Dim sCoFilter As String
                sCoFilter = "[CompanyName] = " & sQt & oNode.Tag & sQt
                oResults = pOLA.Contacts.Items.Restrict(sCoFilter)
            Else
                ' For '<No Company>' the whole collection is walked, and the test below keeps only
                ' entries with an empty CompanyName.
                oResults = pOLA.Contacts.Items
            End If

            Dim lstDept As New ArrayList
            Dim oSorted As New Hashtable
            Dim sText As String
            Dim bToShow As Boolean
            For Each oCo In oResults
                If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                ' True for every result under a real company, since Restrict already matched the
                ' name. Under '<No Company>' it keeps only entries with no company name.
                If oNode.Tag <> csCompanyUnknownNode Or _
                   oCo.CompanyName = "" Then
                    If bFilterGroup Then
                        If hmCoID_GrIDFlt.ContainsKey(oCo.Oid) Then
                            bToShow = IsContactShown(oCo, sPFilter)
                        Else
                            bToShow = False
                        End If
                    Else
                        bToShow = IsContactShown(oCo, sPFilter)
                    End If
                Else
                    bToShow = False
                End If
                ' Entries for which IsCompany is true are left out, so the company's own entry is
                ' not listed as one of its people.
                If bToShow And Not IsCompany(oCo) Then
                    sText = oCo.Department
                    ' People with a department are represented only by their department node;
                    ' ProfilesTreeExpandDept lists them when that node is opened. Under '<No
                    ' Company>' everyone goes straight into the person list.
                    If sText <> "" And oNode.Tag <> csCompanyUnknownNode Then
                        If Not lstDept.Contains(sText) Then
                            lstDept.Add(sText)
                        End If
                    Else
                        AddSortedContactName(oCo, iSortByDep, oSorted)
                    End If
                End If
            Next
            lstDept.Sort()
            For Each sText In lstDept
                AddTreeNode(oNode, ciIconTypeDepartment, sText, sText)
                System.Windows.Forms.Application.DoEvents()
            Next

            Dim lstSorted As New ArrayList
            lstSorted.AddRange(oSorted.Keys)
            lstSorted.Sort()
            For Each sText In lstSorted
                ' Person tags are '<company name> <Oid>', from which GetContactID takes the last
                ' part.
                AddTreeNode(oNode, ciIconTypePerson, oNode.Tag & _
                    " " & oSorted.Item(sText), sText)
                lCnt = lCnt + 1
                System.Windows.Forms.Application.DoEvents()
            Next

            oNode.Text = oNode.Tag & " (" & lCnt & ")"

            lstDept.Clear()
            lstSorted.Clear()
            oSorted.Clear()
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MsgBox("Error populating company: " & ex.Message)
        Finally
            ' Only the collection returned by Restrict is disposed; the full Items collection
            ' walked for '<No Company>' is left alone, as in GetRestrictedContacts.
            If oNode.Tag <> csCompanyUnknownNode Then
                If Not oResults Is Nothing Then oResults.Dispose()
                oResults = Nothing
            End If
            EndProcess(ciProcTreeProfile)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a department node with the people of its parent company and this department who pass
    ''' IsContactShown. When a personal group sits two levels up, only that group's members are
    ''' shown. Person tags are '&lt;department&gt; &lt;Oid&gt;', and the count in the text is the
    ''' number of people added.
    ''' </summary>
    Public Sub ProfilesTreeExpandDept(ByRef oNode As TreeNode, ByVal sPFilter As String)
        '
        'Populate company/department expanded department node
        '
        If Not BegProcess(ciProcTreeProfile) Then Exit Sub
        Dim lCnt As Integer = 0
        Dim oCo As Contact = Nothing
        Dim oResults As OutlookItemCollection = Nothing
        Dim bFilterGroup As Boolean = False
        Dim hmCoID_GrIDFlt As Hashtable = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor
            If Not oNode.Parent Is Nothing AndAlso _
               Not oNode.Parent.Parent Is Nothing Then
                Dim oGrp As TreeNode = oNode.Parent.Parent
                If oGrp.ImageIndex = ciIconTypePersGroup Then
                    bFilterGroup = True
                    Dim lGrID As Integer = oGrp.Tag
                    hmCoID_GrIDFlt = ReadContactGroups(lGrID)
                End If
                oGrp = Nothing
            End If

            Dim sQt As String = Chr(34)
            Dim sCoFilter As String
            ' The parent node's Tag is the company name and this node's Tag is the department
            ' name, so both must match.
            sCoFilter = "[CompanyName] = " & sQt & oNode.Parent.Tag & sQt & _
                        " And [Department] = " & sQt & oNode.Tag & sQt
            oResults = pOLA.Contacts.Items.Restrict(sCoFilter)

            '
            'Create arraylist from contacts
            '
            Dim oSorted As New Hashtable
            Dim sText As String
            Dim bToShow As Boolean
            For Each oCo In oResults
                If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                ' This node's tag is a department name, so for a real department the first part
                ' holds and only the group and filter tests decide.
                If oNode.Tag <> csCompanyUnknownNode Or _
                   oCo.CompanyName = "" Then
                    If bFilterGroup Then
                        If hmCoID_GrIDFlt.ContainsKey(oCo.Oid) Then
                            bToShow = IsContactShown(oCo, sPFilter)
                        Else
                            bToShow = False
                        End If
                    Else
                        bToShow = IsContactShown(oCo, sPFilter)
                    End If
                Else
                    bToShow = False
                End If
                If bToShow And Not IsCompany(oCo) Then
                    AddSortedContactName(oCo, iSortByDep, oSorted)
                End If
            Next

            Dim lstSorted As New ArrayList
            lstSorted.AddRange(oSorted.Keys)
            lstSorted.Sort()
            For Each sText In lstSorted
                AddTreeNode(oNode, ciIconTypePerson, oNode.Tag & _
                    " " & oSorted.Item(sText), sText)
                lCnt = lCnt + 1
                System.Windows.Forms.Application.DoEvents()
            Next

            lstSorted.Clear()
            oSorted.Clear()

            oNode.Text = GetStringNoNumber(oNode.Text) & " (" & lCnt & ")"
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MsgBox("Error populating department: " & ex.Message)
        Finally
            If Not oResults Is Nothing Then oResults.Dispose()
            oResults = Nothing
            EndProcess(ciProcTreeProfile)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a category node in two parts: first the personal groups defined for this category,
    ''' then the contacts in it, shown per company or per person according to iSortByCat. Group
    ''' nodes carry the group ID as their tag and are not included in the count appended to the
    ''' text.
    ''' </summary>
    Public Sub ProfilesTreeExpandCategory(ByRef oNode As TreeNode, ByVal sPFilter As String)
        '
        'Populate profile category node
        '
        If Not BegProcess(ciProcTreeProfile) Then Exit Sub
        Dim lCnt As Integer = 0
        Dim oContact As Contact = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Fill companies/departments list
            Dim oResultLst As New ArrayList
            Dim hmGroupNames As New Hashtable
            Dim hmIDName As Hashtable = ReadGroupNames(oNode.Tag)
            Dim sText As String
            If Len(sPFilter) = 0 Then
                '
                'No filter, simply add existing group names
                '
                Dim lGrID As Integer
                For Each lGrID In hmIDName.Keys
                    sText = hmIDName.Item(lGrID)
                    ' Group names act as the key, so groups with the same name in this category
                    ' yield one node, carrying the first ID read.
                    If Not oResultLst.Contains(sText) Then
                        oResultLst.Add(sText)
                        hmGroupNames.Add(sText, lGrID)
                    End If
                Next
            Else
                '
                'We have a filter in progress. Try to determine if
                'there's any output for each group name.
                '
                Dim lGrID As Integer
                Dim lCoID As Integer
                ' A group is listed as soon as any one of its members passes IsContactShown.
                For Each lGrID In hmIDName.Keys
                    If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                    Dim hmCoID_GrID As Hashtable = ReadContactGroups(lGrID)
                    For Each lCoID In hmCoID_GrID.Keys
                        If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                        Dim bToShow As Boolean = False
                        Try
                            oContact = pOLA.GetItemFromOid(lCoID, ItemType.Contact)
                            bToShow = IsContactShown(oContact, sPFilter)
                        Catch ex As Exception
                            MsgBox("Error finding contact " & lCoID & ": " & ex.Message)
                            Dim sSQL As String = "DELETE FROM CONTACT_PGROUPS " & _
                                       "WHERE CPG_CONTACT_ID = " & lCoID
                            AdoUpdate(sSQL)
                        Finally
                            If Not oContact Is Nothing Then oContact.Dispose()
                            oContact = Nothing
                        End Try

                        If bToShow And hmIDName.ContainsKey(lGrID) Then
                            sText = hmIDName.Item(lGrID)
                            If Not oResultLst.Contains(sText) Then
                                oResultLst.Add(sText)
                                hmGroupNames.Add(sText, lGrID)
                            End If
                        End If
                    Next
                Next
            End If

            oResultLst.Sort()

            Dim sName As String
            For Each sName In oResultLst
                ' CStr turns the ID into the tag that ProfilesTreeExpandPersGroup later converts
                ' back into a group ID.
                AddTreeNode(oNode, ciIconTypePersGroup, CStr(hmGroupNames.Item(sName)), sName)
                System.Windows.Forms.Application.DoEvents()
            Next
            oResultLst.Clear()
            hmGroupNames.Clear()
            hmIDName.Clear()

            '
            'Then lines that group by company or department
            '
            Dim sQt As String = Chr(34)
            Dim sFilter As String = ""
            ' Select And format a filter based on the current
            ' category being viewed
            Select Case oNode.Tag
                Case csAllCategoriesNode
                    ' Select All categories
                    sFilter = ""
                Case csNoCategoryNode
                    ' All items that belong to no categories
                    sFilter = csNoCategoryNode
                Case Else
                    ' Format a filter that selects all items having at
                    ' least this category in its category list
                    sFilter = "[Categories] = " & sQt & _
                              oNode.Tag & sQt
            End Select

            ' The '<No Category>' marker is passed through unchanged; GetRestrictedContacts
            ' recognises it and walks all contacts instead of calling Restrict.
            Dim htResult As Hashtable = GetRestrictedContacts( _
                sFilter, sPFilter)
            '
            'Create arraylist from contacts
            '
            Dim lstSorted As New ArrayList
            lstSorted.AddRange(htResult.Keys)
            lstSorted.Sort()
            Dim sKey As String
            For Each sKey In lstSorted
                If ShouldProcessStop(ciProcTreeProfile) Then Exit For
                ' In company mode each key is a company name and the tag is that name, or '<No
                ' Company>'. In the person modes the tag is '<category> <Oid>'.
                If iSortByCat = ciSortByCompany Then
                    AddTreeNode(oNode, ciIconTypeCompany, htResult.Item(sKey), sKey)
                Else
                    'contact item type
                    AddTreeNode(oNode, ciIconTypePerson, oNode.Tag & _
                        " " & htResult.Item(sKey), sKey)
                End If
                lCnt = lCnt + 1
                System.Windows.Forms.Application.DoEvents()
            Next
            lstSorted.Clear()
            htResult.Clear()

            oNode.Text = GetStringNoNumber(oNode.Text) & " (" & lCnt & ")"
            Cursor.Current = Cursors.Default
        Catch ex As Exception
            MsgBox("Error populating category: " & ex.Message)
        Finally
            EndProcess(ciProcTreeProfile)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one display-text → tag entry for a contact according to iSortBy. Company mode uses the
    ''' company name, or '&lt;No Company&gt;' when it is empty, for both text and tag. The person
    ''' modes build 'First Last' or 'Last, First', or one part alone if the other is empty, with the
    ''' Oid as the tag. A contact with no names adds nothing in the person modes.
    ''' </summary>
    Private Sub AddSortedContactName(ByRef pItem As Contact, _
                                    ByVal iSortBy As Integer, _
                                    ByRef htResult As Hashtable)

        Dim sMainText As String = ""
        Dim sTagText As String

        Select Case iSortBy
            Case ciSortByCompany
                If Len(pItem.CompanyName) > 0 Then
                    sMainText = pItem.CompanyName
                    sTagText = pItem.CompanyName
                Else
                    sMainText = csCompanyUnknownNode
                    sTagText = csCompanyUnknownNode
                End If
            Case ciSortByFirstLast
                If Len(pItem.FirstName) > 0 Or _
                    Len(pItem.LastName) > 0 Then
                    If Len(pItem.FirstName) = 0 Then
                        sMainText = pItem.LastName
                    ElseIf Len(pItem.LastName) = 0 Then
                        sMainText = pItem.FirstName
                    Else
                        ' Example: Ann and Lee give 'Ann Lee' here and 'Lee, Ann' in the
                        ' last-first mode; Lee alone gives 'Lee' in both modes.
                        sMainText = pItem.FirstName & " " & _
                            pItem.LastName
                    End If
                    sTagText = pItem.Oid
                Else
                    sMainText = ""
                End If
            Case ciSortByLastFirst
                If Len(pItem.FirstName) > 0 Or _
                    Len(pItem.LastName) > 0 Then
                    If Len(pItem.FirstName) = 0 Then
                        sMainText = pItem.LastName
                    ElseIf Len(pItem.LastName) = 0 Then
                        sMainText = pItem.FirstName
                    Else
                        sMainText = pItem.LastName & ", " & _
                            pItem.FirstName
                    End If
                    sTagText = pItem.Oid
                Else
                    sMainText = ""
                End If
        End Select
        ' The Len check keeps nameless contacts out. ContainsKey is checked first because
        ' Hashtable.Add throws on a duplicate key, so the first contact with a given text wins.
        If Not htResult.ContainsKey(sMainText) And _
            Len(sMainText) > 0 Then
            htResult.Add(sMainText, sTagText)
        End If
    End Sub

    ''' <summary>
    ''' Returns the display-text → tag map for one category view. sFilter is a Restrict expression,
    ''' empty for all contacts, or the '&lt;No Category&gt;' marker, which loads all contacts and
    ''' keeps those with empty Categories. Each contact must also pass IsContactShown, so
    ''' sCurCategory and sPFilter both apply, and AddSortedContactName shapes the entries using
    ''' iSortByCat. After an error, the entries gathered so far are returned.
    ''' </summary>
    Private Function GetRestrictedContacts( _
        ByVal sFilter As String, _
        ByVal sPFilter As String) _
        As Hashtable

        Dim oCont As Contact
        Dim htResult As New Hashtable
        Dim oResults As OutlookItemCollection = Nothing
        Dim bToShow As Boolean
        'Get profiles
        Try
            If Len(sFilter) > 0 And sFilter <> csNoCategoryNode Then
                oResults = pOLA.Contacts.Items.Restrict(sFilter)
            Else
                oResults = pOLA.Contacts.Items
            End If
            For Each oCont In oResults
                'Check for profile no category
                bToShow = True
                If sFilter = csNoCategoryNode Then
                    If Len(oCont.Categories) <> 0 Then bToShow = False
                End If
                If bToShow And IsContactShown(oCont, sPFilter) Then
                    AddSortedContactName(oCont, iSortByCat, htResult)
                End If
            Next
        Catch ex As Exception
            MsgBox("Error getting category members: " & ex.Message)
        Finally
            ' Disposal uses the same condition as the Restrict call, so only a restricted
            ' collection is disposed.
            If Len(sFilter) > 0 And sFilter <> csNoCategoryNode Then
                If Not oResults Is Nothing Then oResults.Dispose()
                oResults = Nothing
            End If
        End Try
        Return htResult
    End Function

    ''' <summary>
    ''' Recounts a node's company and person children and rewrites its text as '&lt;text&gt; (n)'.
    ''' Department, group and category children are not counted, matching the counts the expand
    ''' routines write.
    ''' </summary>
    Public Sub SetupContactCount(ByRef oNode As TreeNode)
        If oNode Is Nothing Then Exit Sub
        '
        'Set contacts count for node
        '
        Dim oChild As TreeNode

        Dim iCnt As Integer = 0
        For Each oChild In oNode.Nodes
            If oChild.ImageIndex = ciIconTypeCompany Or _
                oChild.ImageIndex = ciIconTypePerson Then
                iCnt = iCnt + 1
            End If
        Next
        oNode.Text = GetStringNoNumber(oNode.Text) & " (" & iCnt & ")"
    End Sub

    ''' <summary>
    ''' Returns the free-text part of a contact's body: every line without ' = ', each followed by a
    ''' newline. Lines with ' = ' are the custom data read by GetBodyCustomData, so a note line that
    ''' happens to contain ' = ' is treated as data and left out here.
    ''' </summary>
    Public Function GetBodyNote(ByRef pItem As Contact) As String
        Dim sNotes As String = ""
        Dim rdContents As New System.IO.StringReader(pItem.Body)
        Dim sLine As String = rdContents.ReadLine
        Do While Not sLine Is Nothing
            If sLine.IndexOf(" = ") < 0 Then sNotes = sNotes & _
                sLine & vbNewLine
            sLine = rdContents.ReadLine
        Loop
        Return sNotes
    End Function

    ''' <summary>
    ''' Parses each 'name = value' line of the body into the map, splitting at the first ' = ' and
    ''' trimming both sides. A line with an empty name or value is skipped, and a later line with
    ''' the same name overwrites the earlier one.
    ''' </summary>
    Public Function GetBodyCustomData(ByRef pItem As Contact) As Hashtable
        Dim hmCustom As New Hashtable
        Dim rdContents As New System.IO.StringReader(pItem.Body)
        Dim sLine As String = rdContents.ReadLine
        Do While Not sLine Is Nothing
            Dim iIdx As Integer = sLine.IndexOf(" = ")
            If iIdx >= 0 Then
                Dim sID As String = sLine.Substring(0, iIdx).Trim()
                ' Example: 'Size = Large' gives 'Size' → 'Large', while 'Size = ' ends right after
                ' the separator and is skipped.
                If Len(sLine) > iIdx + 3 Then
                    Dim sVal As String = _
                        sLine.Substring(iIdx + 3).Trim()
                    If Len(sID) > 0 And Len(sVal) > 0 Then
                        hmCustom(sID) = sVal
                    End If
                End If
            End If
            sLine = rdContents.ReadLine
        Loop
        Return hmCustom
    End Function

    ''' <summary>
    ''' Rebuilds a body from a note and a data map, the inverse of GetBodyNote and
    ''' GetBodyCustomData. The note comes first, then a 'Group' line if that key is present, then
    ''' the other keys in sorted order, each as 'key = value' plus a newline. The note should end
    ''' with a newline, as GetBodyNote's output does, or the first data line joins its last line.
    ''' </summary>
    Public Function CreateBodyFromParts( _
        ByVal sNote As String, _
        ByVal hmData As Hashtable) _
        As String

        Dim sBody As String = sNote
        Dim lstSorted As New ArrayList(hmData.Keys)
        lstSorted.Sort()
        ' Example: note 'Call back' plus a newline, with data Size=Large and Group=VIP, gives
        ' 'Call back', 'Group = VIP' and 'Size = Large', each on its own line.
        If lstSorted.Contains("Group") Then
            sBody = sBody & "Group = " & hmData("Group") & vbNewLine
            lstSorted.Remove("Group")
        End If
        Dim sID As String
        For Each sID In lstSorted
            sBody = sBody & sID & " = " & hmData(sID) & vbNewLine
        Next
        Return sBody
    End Function

End Module
