''' <summary>
''' Shared helpers used across the forms: message boxes, tree view, list view and combo box
''' handling, display formatting, note files, help pages, and bulk edits of Pocket Outlook contacts
''' with their group links in the local database. List rows built by NewListViewItem carry their
''' record key as the last subitem, and the key lookups read it back from the column at index
''' Columns.Count - 1. Company-wide contact edits select contacts with a Restrict filter on
''' CompanyName. The category and group updates skip contacts whose first and last names are both
''' empty. Most failures are caught and reported in a message box rather than thrown.
''' </summary>
Module modUtils
    ''' <summary>
    ''' Type codes passed as iType to GetFormattedValue to pick a formatting branch; vbArray selects
    ''' the percent branch there.
    ''' </summary>
    Public Const vbString As Integer = 8
    Public Const vbCurrency As Integer = 6
    Public Const vbArray As Integer = 8192
    Public Const vbDouble As Integer = 5
    Public Const vbLong As Integer = 3
    Public Const vbDate As Integer = 7

    Public Sub ShowError(ByVal sMsg As String)
        MsgBox(sMsg, MsgBoxStyle.Critical, "Smarty")
        ' Clearing Err after the message means a caller that checks Err.Number afterwards sees no
        ' error.
        Err.Clear()
    End Sub

    Public Function ShowConfirm(ByVal sMsg As String) As Boolean
        ' Returns True only for the Yes button; any other result gives False.
        If MsgBox(sMsg, MsgBoxStyle.YesNo, "Smarty") = MsgBoxResult.Yes Then
            ShowConfirm = True
        Else
            ShowConfirm = False
        End If

    End Function

    Public Sub ShowInfo(ByVal sMsg As String)
        MsgBox(sMsg, MsgBoxStyle.Information, "Smarty")
    End Sub

    Public Sub ShowErrorDesc(ByVal sMsg As String, ByVal sErrDesc As String)
        ' The reason goes on its own line under the main message, and routing through ShowError
        ' also clears Err.
        ShowError(sMsg & vbCrLf & "Reason: " & sErrDesc)
    End Sub

    ''' <summary>
    ''' Walks from the given node up through its parents and returns the Tag of the first node whose
    ''' icon marks it as a company, or an empty string if no node on that path has that icon.
    ''' oSelNode must not be Nothing, since its ImageIndex is read first.
    ''' </summary>
    Public Function GetCompanyNodeKey(ByRef oTree As System.Windows.Forms.TreeView, ByRef oSelNode As System.Windows.Forms.TreeNode) As String
        Dim oNode As System.Windows.Forms.TreeNode = oSelNode
        Dim stKey As String = ""

        Do
            ' The starting node is tested before any parent, so selecting a company node returns
            ' its own key.
            If oNode.ImageIndex = ciIconTypeCompany Then
                stKey = oNode.Tag
                Exit Do
            End If
            ' Reaching the root without a company node leaves stKey empty and ends the loop.
            If oNode.Parent Is Nothing Then Exit Do
            oNode = oNode.Parent
        Loop While stKey = ""

        oNode = Nothing
        GetCompanyNodeKey = stKey
    End Function

    ''' <summary>
    ''' Strips a trailing parenthesised suffix and the spaces before it, so 'Sales (2)' becomes
    ''' 'Sales'. Only the last '(' is used, so 'A (b) (3)' gives 'A (b)'. Strings not ending in ')'
    ''' or without any '(' come back unchanged, and an empty or Nothing input is returned as is.
    ''' </summary>
    Public Function GetStringNoNumber(ByVal sStr As String) As String
        Dim lPos As Integer
        Dim sRet As String
        Dim bNumber As Boolean

        If Len(sStr) = 0 Then
            GetStringNoNumber = sStr
            Exit Function
        End If

        If sStr.EndsWith(")") Then
            bNumber = False
            ' LastIndexOf gives -1 when there is no '(', which leaves bNumber False and the string
            ' whole.
            lPos = sStr.LastIndexOf("(")
            If lPos >= 0 Then bNumber = True
            If bNumber Then
                sStr = sStr.Substring(0, lPos)
                sRet = sStr.TrimEnd(" ".ToCharArray)
                GetStringNoNumber = sRet
                Exit Function
            End If
        End If

        GetStringNoNumber = sStr
    End Function

    ''' <summary>
    ''' Collects the run of digits at the end of the string by scanning backwards, so 'Group12'
    ''' gives 12, while 'Group' or an empty string gives 0. Digits before the last non-digit are
    ''' ignored: 'a1b2' gives 2. A digit run too large for Integer makes CInt throw.
    ''' </summary>
    Public Function GetLastStringNumber(ByVal sStr As String) As Integer
        Dim lLen As Integer
        Dim sRet As String
        Dim sChar As String

        sRet = ""
        lLen = Len(sStr)
        Do While lLen >= 1
            sChar = Mid$(sStr, lLen, 1)
            ' Mid$ returns one character here, so this test accepts exactly '0' through '9'.
            If sChar >= "0" And sChar <= "9" Then
                sRet = sChar & sRet
            Else
                Exit Do
            End If
            lLen = lLen - 1
        Loop

        If sRet <> "" Then
            GetLastStringNumber = CInt(sRet)
        Else
            GetLastStringNumber = 0
        End If
    End Function

    ''' <summary>
    ''' Turns a value into display text according to iType: currency, percent, number with default
    ''' decimals, whole number or date; any other type code returns the plain string. Nothing,
    ''' DBNull and empty strings give an empty string. Any conversion failure is caught and the raw
    ''' string is returned, so '12abc' with vbDouble shows '12abc'.
    ''' </summary>
    Public Function GetFormattedValue(ByVal sValue As Object, ByVal iType As Integer, ByVal vFormat As Object) As String
        Dim sRetVal As String

        If sValue Is Nothing Or CStr(NullVal(sValue, "")) = "" Then
            GetFormattedValue = ""
            Exit Function
        End If

        Try
            ' The value is made a string first, so every branch below converts from text using the
            ' current regional settings.
            sValue = CStr(sValue)
            Select Case iType
                Case vbString
                    GetFormattedValue = CStr(sValue)
                    Exit Function

                Case vbCurrency
                    sRetVal = FormatCurrency(CDec(sValue), , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    GetFormattedValue = sRetVal
                    Exit Function

                Case vbArray
                    ' The stored value is a percentage number, so 25 is divided to 0.25 before
                    ' FormatPercent shows it as a percentage.
                    sRetVal = FormatPercent(CDbl(sValue) / 100, , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    GetFormattedValue = sRetVal
                    Exit Function

                Case vbDouble
                    sRetVal = FormatNumber(CDbl(sValue), , TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    GetFormattedValue = sRetVal
                    Exit Function

                Case vbLong
                    ' Zero decimals, leading zero on, negatives without parentheses, digit
                    ' grouping on; a string such as '12.6' is rounded by CInt to 13 before
                    ' formatting.
                    sRetVal = FormatNumber(CInt(sValue), 0, TriState.True, TriState.False, TriState.True)
                    GetFormattedValue = sRetVal
                    Exit Function

                Case vbDate
                    ' vFormat is only tested for DBNull; otherwise it must convert to an integer
                    ' DateFormat value, with Nothing converting to 0, the general format, and
                    ' anything unconvertible falling to the Catch.
                    If IsDBNull(vFormat) Then
                        sRetVal = FormatDateTime(CDate(sValue))
                    Else
                        sRetVal = FormatDateTime(CDate(sValue), CInt(vFormat))
                    End If
                    GetFormattedValue = sRetVal
                    Exit Function
            End Select

            GetFormattedValue = CStr(sValue)
        Catch ex As Exception
            GetFormattedValue = CStr(sValue)
        End Try

    End Function

    Public Sub SetListViewFullRowSelection(ByRef lv As System.Windows.Forms.ListView)
        lv.FullRowSelect = True
    End Sub

    ''' <summary>
    ''' Selects the first item whose ItemData equals lSelectedID, or the first item when none
    ''' matches; an empty combo is left unchanged. Every item must be a MyList, otherwise the CType
    ''' cast throws.
    ''' </summary>
    Public Sub SetComboListIndex(ByRef cmb As System.Windows.Forms.ComboBox, ByVal lSelectedID As Integer)
        Dim i As Integer
        Dim oObj As MyList

        For i = 0 To cmb.Items.Count - 1
            oObj = CType(cmb.Items(i), MyList)
            If oObj.ItemData = lSelectedID Then
                cmb.SelectedIndex = i
                Exit Sub
            End If
        Next
        If cmb.Items.Count > 0 Then cmb.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Only DBNull is replaced; Nothing passes through as Nothing.
    ''' </summary>
    Public Function NullVal(ByVal vValue As Object, ByVal vValIfNull As Object) As Object
        If IsDBNull(vValue) Then
            NullVal = vValIfNull
        Else
            NullVal = vValue
        End If
    End Function

    ''' <summary>
    ''' Selects the row whose last-column subitem equals the key, falling back to the first row when
    ''' the key is Nothing, empty or not found. Because sKeyID is ByRef, a Nothing key is written
    ''' back to the caller as an empty string.
    ''' </summary>
    Public Sub SetListViewSelection(ByRef lst As System.Windows.Forms.ListView, ByRef sKeyID As String)
        Dim i As Integer
        Dim lCol As Integer

        lCol = lst.Columns.Count - 1
        If sKeyID Is Nothing Then sKeyID = ""
        If Len(sKeyID) > 0 Then
            For i = 0 To lst.Items.Count - 1
                If lst.Items(i).SubItems(lCol).Text = sKeyID Then
                    lst.Items(i).Selected = True
                    Exit Sub
                End If
            Next
        End If

        If lst.Items.Count > 0 Then lst.Items(0).Selected = True
    End Sub

    ''' <summary>
    ''' Linear search on the last-column key; returns Nothing when no row matches. Unlike
    ''' SetListViewSelection, a Nothing key is not turned into an empty string here.
    ''' </summary>
    Public Function GetListViewItem(ByRef lst As System.Windows.Forms.ListView, ByRef sKeyID As String) As System.Windows.Forms.ListViewItem
        Dim i As Integer
        Dim lCol As Integer

        lCol = lst.Columns.Count - 1
        For i = 0 To lst.Items.Count - 1
            If lst.Items(i).SubItems(lCol).Text = sKeyID Then
                GetListViewItem = lst.Items(i)
                Exit Function
            End If
        Next
        GetListViewItem = Nothing
    End Function

    Public Function RandomInt() As Integer
        ' Rnd returns a Single in [0, 1), so scaling by 2^31 spreads the result over the
        ' non-negative Integer range, with rounding on the conversion to Integer.
        ' GetNewFileNoteName uses it for file names.
        RandomInt = 2147483648.0! * Rnd()
    End Function

    Public Function GetGeneralDate(ByVal dDate As Date, ByVal bTime As Boolean) As String
        ' An unset Date, zero ticks or 1 January 0001, is shown as empty text; other dates use the
        ' short date, or with bTime the general date and time, under the current regional
        ' settings.
        If dDate = New Date(0) Then
            GetGeneralDate = ""
        Else
            If Not bTime Then
                GetGeneralDate = Format$(dDate, "Short Date")
            Else
                GetGeneralDate = Format$(dDate, "General Date")
            End If
        End If
    End Function

    Public Function IsDateOk(ByVal dDate As Object) As Boolean
        ' Only years 1900 to 2999 pass and DBNull fails; any other value is converted to Date by
        ' Year, so an unconvertible value throws.
        If IsDBNull(dDate) Then
            IsDateOk = False
        ElseIf Year(dDate) < 1900 Or Year(dDate) >= 3000 Then
            IsDateOk = False
        Else
            IsDateOk = True
        End If
    End Function


    Public Function IsCompany(ByRef pItem As InTheHand.PocketOutlook.Contact) As Object
        ' A contact counts as a company only when both name parts are empty and CompanyName is
        ' not; the Boolean result is returned boxed as Object.
        If pItem.FirstName = "" And pItem.LastName = "" And pItem.CompanyName <> "" Then
            IsCompany = True
        Else
            IsCompany = False
        End If

    End Function

    Public Function IsPersonal(ByRef pItem As InTheHand.PocketOutlook.Contact) As Object
        ' Case-insensitive substring test on the whole Categories text, so 'personal' or any
        ' category name that merely contains the word also counts.
        IsPersonal = InStr(1, pItem.Categories, "Personal", CompareMethod.Text) > 0
    End Function

    ''' <summary>
    ''' The key goes into Tag, where GetCompanyNodeKey reads it back, and the same icon is used
    ''' selected and unselected. With no parent nothing is added and Nothing is returned, so
    ''' top-level nodes cannot be made through this function.
    ''' </summary>
    Public Function AddTreeNode(ByRef oParent As System.Windows.Forms.TreeNode, ByVal iIcon As Integer, ByRef sKey As String, ByRef sText As String) As System.Windows.Forms.TreeNode
        Dim oNode As System.Windows.Forms.TreeNode

        If oParent Is Nothing Then
            AddTreeNode = Nothing
            Exit Function
        End If

        oNode = New System.Windows.Forms.TreeNode
        oNode.Text = sText
        oNode.ImageIndex = iIcon
        oNode.SelectedImageIndex = iIcon
        oNode.Tag = sKey

        oParent.Nodes.Add(oNode)
        AddTreeNode = oNode

    End Function

    ''' <summary>
    ''' sText fills the first column and sSubItems is read from index 1 up, so its index 0 is never
    ''' used. The ID is appended last, and the key lookups read the subitem at Columns.Count - 1, so
    ''' the list needs 2 plus UBound(sSubItems) columns. For example, sSubItems(0 To 3) gives
    ''' subitems 1 to 3 plus the ID at 4, matching a five-column list.
    ''' </summary>
    Public Function NewListViewItem(ByVal sID As String, ByVal sText As String, ByVal iIcon As Integer, ByRef sSubItems() As String) As System.Windows.Forms.ListViewItem
        Dim oLvItem As System.Windows.Forms.ListViewItem
        Dim oSub As System.Windows.Forms.ListViewItem.ListViewSubItem
        Dim i As Integer

        oLvItem = New System.Windows.Forms.ListViewItem(sText)
        oLvItem.ImageIndex = iIcon
        'fill subitems with data
        For i = 1 To UBound(sSubItems)
            oSub = New System.Windows.Forms.ListViewItem.ListViewSubItem
            oSub.Text = sSubItems(i)
            oLvItem.SubItems.Add(oSub)
        Next

        oSub = New System.Windows.Forms.ListViewItem.ListViewSubItem
        oSub.Text = sID
        oLvItem.SubItems.Add(oSub)

        NewListViewItem = oLvItem

    End Function

    ''' <summary>
    ''' Reads the key from the last column of the first selected row; returns Nothing, not an empty
    ''' string, when nothing is selected.
    ''' </summary>
    Public Function GetSelectedLVIKey(ByRef lst As System.Windows.Forms.ListView) As String
        Dim lCol As Integer
        Dim oItem As System.Windows.Forms.ListViewItem

        If lst.SelectedIndices.Count = 0 Then
            GetSelectedLVIKey = Nothing
        Else
            oItem = lst.Items(lst.SelectedIndices(0))
            lCol = lst.Columns.Count - 1
            GetSelectedLVIKey = oItem.SubItems(lCol).Text
            oItem = Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns the first selected row or Nothing, without reading the key column.
    ''' </summary>
    Public Function GetSelectedLVI(ByRef lst As System.Windows.Forms.ListView) As System.Windows.Forms.ListViewItem

        If lst.SelectedIndices.Count = 0 Then
            GetSelectedLVI = Nothing
        Else
            GetSelectedLVI = lst.Items(lst.SelectedIndices(0))
        End If

    End Function

    'create random file name in the work directory
    Public Function GetNewFileNoteName() As String
        ' Existence of the name is not checked here; ShowFileNote creates the file when it is
        ' missing.
        GetNewFileNoteName = sWorkDirectory & "\" & RandomInt() & ".pwi"
    End Function

    ''' <summary>
    ''' Creates an empty file when the note does not exist yet, then passes its path to ShellExec
    ''' with no arguments. Any error, such as a bad path, is reported together with the file name
    ''' instead of being thrown.
    ''' </summary>
    Public Sub ShowFileNote(ByVal sNoteFile As String)
        Dim oFileInfo As System.IO.FileInfo
        Dim oStream As System.IO.FileStream

        Try
            oFileInfo = New System.IO.FileInfo(sNoteFile)

            If Not oFileInfo.Exists Then
                oStream = oFileInfo.Create
                ' The new stream is closed at once so this process no longer holds the file open
                ' when another program opens it.
                oStream.Close()
                oStream = Nothing
            End If

            oFileInfo = Nothing
            ShellExec(sNoteFile, "")
        Catch ex As Exception
            MsgBox("Error displaying note " & sNoteFile & ": " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Gives every contact whose CompanyName equals sOldCompany the new company name and saves it,
    ''' including company records that have no person names.
    ''' </summary>
    Public Sub ChangeCompanyForAllContacts(ByVal sOldCompany As String, ByVal sNewCompany As String)
        Dim pItems As InTheHand.PocketOutlook.OutlookItemCollection = Nothing
        Dim pItem As InTheHand.PocketOutlook.Contact
        Dim i As Integer

        pItem = Nothing

        Try

            pItems = pOLA.Contacts.Items.Restrict("[CompanyName] = " & Chr(34) & sOldCompany & Chr(34))

            ' Counting down from the last index keeps the remaining indexes valid even if a saved
            ' contact drops out of the restricted collection.
            For i = pItems.Count - 1 To 0 Step -1
                pItem = CType(pItems(i), InTheHand.PocketOutlook.Contact)

                pItem.CompanyName = sNewCompany
                pItem.Save()
            Next
        Catch ex As Exception
            MsgBox("Error changing company name: " & ex.Message)
        Finally
            ' Disposing in Finally releases the collection on success and on error alike.
            If Not pItems Is Nothing Then pItems.Dispose()
            pItems = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds each comma-separated company category that a named contact of the company lacks,
    ''' keeping the contact's existing categories first. For example, company categories 'Sales,
    ''' VIP' and contact categories 'VIP' give 'VIP, Sales'. The contact is saved even when nothing
    ''' was added.
    ''' </summary>
    Public Sub SetCompanyCategoriesForAllContacts(ByVal sCompanyName As String, ByVal sCompanyCats As String)
        Dim pItems As InTheHand.PocketOutlook.OutlookItemCollection = Nothing
        Dim pItem As InTheHand.PocketOutlook.Contact
        Dim i, j, t As Integer
        Dim sCompCats() As String
        Dim sArrCats() As String
        Dim sContactCats() As String
        Dim sCategories As String

        pItem = Nothing
        ' Entries are trimmed once so they compare equal to trimmed contact categories; an empty
        ' sCompanyCats splits into one empty entry, which the Len test below ignores.
        sCompCats = Split(sCompanyCats, ",")
        For t = LBound(sCompCats) To UBound(sCompCats)
            sCompCats(t) = Trim(sCompCats(t))
        Next

        ' sArrCats is a working copy because matched entries get blanked while one contact is
        ' checked.
        ReDim sArrCats(UBound(sCompCats))
        Try
            pItems = pOLA.Contacts.Items.Restrict("[CompanyName] = " & Chr(34) & sCompanyName & Chr(34))

            For i = pItems.Count - 1 To 0 Step -1
                pItem = CType(pItems(i), InTheHand.PocketOutlook.Contact)

                ' Refilling before each contact restores entries blanked for the previous one.
                Array.Copy(sCompCats, 0, sArrCats, 0, sCompCats.Length)

                If pItem.FirstName = "" And pItem.LastName = "" Then Continue For

                sContactCats = Split(pItem.Categories, ",")
                sCategories = pItem.Categories

                ' Each contact category blanks at most one matching company entry, so afterwards
                ' only the categories the contact lacks stay non-empty.
                For j = LBound(sContactCats) To UBound(sContactCats)
                    For t = LBound(sArrCats) To UBound(sArrCats)
                        If Trim(sContactCats(j)) = sArrCats(t) Then
                            sArrCats(t) = ""
                            Exit For
                        End If
                    Next
                Next

                For t = LBound(sArrCats) To UBound(sArrCats)
                    If Len(sArrCats(t)) > 0 Then
                        ' Missing categories are appended after ', ' separators; the existing text
                        ' is kept as it was, spacing included.
                        If Len(sCategories) > 0 Then sCategories = sCategories & ", "
                        sCategories = sCategories & sArrCats(t)
                    End If
                Next

                pItem.Categories = sCategories
                pItem.Save()
            Next

        Catch ex As Exception
            MsgBox("Error changing company categories: " & ex.Message)
        Finally
            If Not pItems Is Nothing Then pItems.Dispose()
            pItems = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same merge as SetCompanyCategoriesForAllContacts for one contact, blanking sCompCats
    ''' directly since it is used only once. Unlike the company-wide version, it does not skip
    ''' contacts without names, and it saves even when nothing changed.
    ''' </summary>
    Public Sub SetCategoriesForContact(ByRef pItem As InTheHand.PocketOutlook.Contact, ByVal sCompanyCats As String)
        Dim i, j, t As Integer
        Dim sCompCats() As String
        Dim sContactCats() As String
        Dim sCategories As String

        sCompCats = Split(sCompanyCats, ",")
        For t = LBound(sCompCats) To UBound(sCompCats)
            sCompCats(t) = Trim(sCompCats(t))
        Next


        Try
            sContactCats = Split(pItem.Categories, ",")
            sCategories = pItem.Categories

            For j = LBound(sContactCats) To UBound(sContactCats)
                For t = LBound(sCompCats) To UBound(sCompCats)
                    If Trim(sContactCats(j)) = sCompCats(t) Then
                        sCompCats(t) = ""
                        Exit For
                    End If
                Next
            Next

            For t = LBound(sCompCats) To UBound(sCompCats)
                If Len(sCompCats(t)) > 0 Then
                    If Len(sCategories) > 0 Then sCategories = sCategories & ", "
                    sCategories = sCategories & sCompCats(t)
                End If
            Next

            pItem.Categories = sCategories
            pItem.Save()
        Catch ex As Exception
            MsgBox("Error changing contact categories: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first group linked to contact lOID in CONTACT_PGROUPS that is among the groups
    ''' ReadGroupNames gives for sCategory, or 0 when there is none or an error occurs. ContainsKey
    ''' is called with a boxed Integer, so the Hashtable keys must be Integers for a match.
    ''' </summary>
    Public Function GetContactGroup(ByVal lOID As Integer, ByVal sCategory As String) As Integer
        Dim oRs As InTheHand.Data.Adoce.Recordset = Nothing
        Dim sSql As String
        Dim iGroupID As Integer
        Dim ht As Hashtable
        Dim iGrpID As Integer

        iGroupID = 0

        Try
            ht = ReadGroupNames(sCategory)
            sSql = "select * from CONTACT_PGROUPS where CPG_CONTACT_ID = " & CStr(lOID)
            oRs = AdoSelect(sSql)
            Do Until oRs.EOF
                iGrpID = oRs.Fields("CPG_GROUP_ID").Value
                If ht.ContainsKey(iGrpID) Then
                    iGroupID = iGrpID
                    Exit Do
                End If
                oRs.MoveNext()
            Loop
            oRs.Close()
            oRs = Nothing

        Catch ex As Exception
            MsgBox("Error getting contact group: " & ex.Message)
        End Try

        GetContactGroup = iGroupID
    End Function

    Public Function GetGroupName(ByVal iGroupID As Integer) As String
        Try
            Dim sSql As String = "SELECT PG_NAME FROM PERSONAL_GROUPS WHERE PG_ID=" & CStr(iGroupID)
            ' If AdoGetFirstField throws, the error is shown and the function returns Nothing.
            GetGroupName = AdoGetFirstField(sSql)
        Catch ex As Exception
            MsgBox("Error getting group name: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Removes only the contact's link to its group in sCategory, as found by GetContactGroup;
    ''' links to groups of other categories stay. A result of 0 means no such group and nothing is
    ''' deleted.
    ''' </summary>
    Public Sub DeleteContactGroup(ByVal lOID As Integer, ByVal sCategory As String)
        Dim oRs As InTheHand.Data.Adoce.Recordset = Nothing
        Dim sSql As String
        Dim iGroupID As Integer

        Try
            iGroupID = GetContactGroup(lOID, sCategory)

            If iGroupID <> 0 Then
                sSql = "delete from CONTACT_PGROUPS where CPG_CONTACT_ID = " & CStr(lOID) & " and CPG_GROUP_ID = " & CStr(iGroupID)
                AdoUpdate(sSql)
            End If

        Catch ex As Exception
            MsgBox("Error deleting contact group: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the contact-to-group link only when that exact pair is absent, so repeated calls add
    ''' no duplicates. The contact's other group links are left in place.
    ''' </summary>
    Public Sub SetGroupForContact(ByVal lOID As Integer, ByVal iGroupID As Integer)
        Dim oRs As InTheHand.Data.Adoce.Recordset = Nothing
        Dim sSql As String
        Try
            sSql = "select * from CONTACT_PGROUPS where CPG_CONTACT_ID = " & CStr(lOID) & _
                               " and CPG_GROUP_ID = " & CStr(iGroupID)

            oRs = AdoSelect(sSql)
            If oRs.EOF Then
                sSql = "insert into CONTACT_PGROUPS(CPG_CONTACT_ID, CPG_GROUP_ID) values(" & CStr(lOID) & ", " & CStr(iGroupID) & ")"
                AdoUpdate(sSql)
            End If

            oRs.Close()
            oRs = Nothing

        Catch ex As Exception
            MsgBox("Error setting contact group: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Moves every named contact of the company into group iGroupID. Contacts already in it, per
    ''' ReadContactGroups, are left alone; others lose their group in the current category and get
    ''' the new link. Company records with no names are skipped.
    ''' </summary>
    Public Sub SetGroupForCompanyContacts(ByVal sCompanyName As String, ByVal iGroupID As Integer)
        Dim pItems As InTheHand.PocketOutlook.OutlookItemCollection = Nothing
        Dim pItem As InTheHand.PocketOutlook.Contact
        Dim sSql As String
        Dim ht As Hashtable

        pItem = Nothing

        Try
            ' The wait cursor is reset both after the loop and in Catch, so it is cleared on
            ' either path.
            Cursor.Current = Cursors.WaitCursor
            pItems = pOLA.Contacts.Items.Restrict("[CompanyName] = " & Chr(34) & sCompanyName & Chr(34))
            ht = ReadContactGroups(iGroupID)

            For Each pItem In pItems
                If pItem.FirstName = "" And pItem.LastName = "" Then Continue For
                'remove another group data for this contact if any
                If ht.ContainsKey(pItem.Oid) Then
                    'write as it is
                Else
                    ' The category comes from the shared sCurCategory rather than a parameter, so
                    ' the group removed is the one in whatever category that holds at call time.
                    DeleteContactGroup(pItem.Oid, sCurCategory)
                    'write the new one
                    sSql = "insert into CONTACT_PGROUPS(CPG_CONTACT_ID, CPG_GROUP_ID) values(" & CStr(pItem.Oid) & ", " & CStr(iGroupID) & ")"
                    ' The insert is written directly, without the existence check of
                    ' SetGroupForContact, since ContainsKey already returned False for this
                    ' contact.
                    AdoUpdate(sSql)
                End If

            Next
            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox("Error changing company group: " & ex.Message)
        Finally
            If Not pItems Is Nothing Then pItems.Dispose()
            pItems = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the PG_ID of the group with this name and category, creating the row with an ID from
    ''' AdoGetID when none exists. On error the message is shown and lID is returned as far as it
    ''' got, 0 if the failure came before AdoGetID.
    ''' </summary>
    Public Function AddGroupAsNeeded(ByVal sGroupName As String, ByVal sCategory As String) As Integer
        Dim sSql As String
        Dim oRs As InTheHand.Data.Adoce.Recordset
        Dim lID As Integer

        AddGroupAsNeeded = 0

        Try
            lID = 0
            ' Single quotes in the name become double quotes for both lookup and insert, so it's
            ' is stored as it"s, while the category's quotes are only doubled inside the SQL
            ' literal and stored unchanged.
            sGroupName = Replace(sGroupName, "'", Chr(34))
            sSql = "SELECT * FROM PERSONAL_GROUPS WHERE PG_NAME = '" & sGroupName & "' and PG_CATEGORY = '" & Replace(sCategory, "'", "''") & "'"
            ' A dynamic recordset is opened so that, when no row matches, the same recordset can
            ' take the new row through AddNew.
            oRs = AdoSelectDyn(sSql)
            If Not oRs.EOF Then
                lID = oRs.Fields("PG_ID").Value
                oRs.Close()

                AddGroupAsNeeded = lID
                Exit Function
            End If
            'no item - must create
            lID = AdoGetID("PERSONAL_GROUPS")
            With oRs
                .AddNew()
                .Fields("PG_ID").Value = lID
                .Fields("PG_CATEGORY").Value = sCategory
                .Fields("PG_NAME").Value = sGroupName
                .Update()
                .Close()
            End With

        Catch ex As Exception
            MsgBox("Error adding group: " & ex.Message)
        End Try

        AddGroupAsNeeded = lID
    End Function

    ''' <summary>
    ''' Each call flips the column's ascending flag, so sorting the same column twice reverses the
    ''' order. Rows are wrapped with the column index, sorted with a comparer built from the header,
    ''' then the list is cleared and refilled in that order. The column must be a ColHeader or the
    ''' cast fails into the Catch.
    ''' </summary>
    Public Sub SortListOnColumn(ByRef lst As System.Windows.Forms.ListView, ByRef iColIndex As Integer)
        Dim oColumn As ColHeader
        Dim lSortIndex As Integer
        Dim lItemsCount As Integer
        Dim ArrTemp As System.Collections.ArrayList

        Try
            oColumn = CType(lst.Columns(iColIndex), ColHeader)
            oColumn.ascending = Not oColumn.ascending

            lItemsCount = lst.Items.Count()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' BeginUpdate holds repainting until EndUpdate, so clearing and refilling the rows is
            ' drawn once.
            lst.BeginUpdate()
            ArrTemp = New System.Collections.ArrayList()
            For lSortIndex = 0 To lItemsCount - 1
                ArrTemp.Add(New SortWrapper(lst.Items(lSortIndex), iColIndex))
            Next lSortIndex

            ArrTemp.Sort(0, ArrTemp.Count, New SortWrapper.SortComparer(oColumn))

            ' The same ListViewItem objects are put back, so their subitems, including the key
            ' column, are kept.
            lst.Items.Clear()
            For lSortIndex = 0 To lItemsCount - 1
                lst.Items.Add(CType(ArrTemp(lSortIndex), SortWrapper).sortItem)
            Next lSortIndex

            lst.EndUpdate()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox("Error sorting table: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a zero-terminated byte array one byte per character, one longer than the string; each
    ''' Asc code is masked to its low 8 bits, so 'AB' gives 65, 66, 0. An empty or Nothing string
    ''' gives a single 0 byte.
    ''' </summary>
    Public Function StringToAsciiz(ByVal s As String) As Byte()
        Dim i As Integer
        Dim Buf() As Byte

        ReDim Buf(Len(s))

        For i = 0 To Len(s) - 1
            Buf(i) = Asc(s.Chars(i)) And &HFF
        Next

        Buf(Len(s)) = 0

        StringToAsciiz = Buf
    End Function

    ''' <summary>
    ''' Turns the soft input panel on only when it is off; any exception while changing it is
    ''' swallowed.
    ''' </summary>
    Public Sub EnableSIP(ByVal sipObj As Microsoft.WindowsCE.Forms.InputPanel)

        Try
            With sipObj
                If Not .Enabled Then
                    .Enabled = True
                End If
            End With
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Counterpart of EnableSIP that turns the panel off, also swallowing any exception.
    ''' </summary>
    Public Sub DisableSIP(ByVal sipObj As Microsoft.WindowsCE.Forms.InputPanel)

        Try
            With sipObj
                If .Enabled Then .Enabled = False
            End With
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Opens an .html help page from the program's own folder through clsSysAPI.OpenDocument. Its
    ''' name is the form name with spaces, apostrophes and ampersands removed, plus sPart unless
    ''' that is empty or '0'; for example, 'Edit Contact' with '2' opens EditContact2.html.
    ''' </summary>
    Public Sub ShowHelp(ByVal sForm As String, ByVal sPart As String)
        Dim sFile As String

        Try
            sForm = sForm.Replace(" ", "")
            sForm = sForm.Replace("'", "")
            sForm = sForm.Replace("&", "")

            If Len(sPart) > 0 AndAlso sPart <> "0" Then
                sForm &= sPart
            End If

            Dim sDir As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            sDir = System.IO.Path.GetDirectoryName(sDir)
            ' A separator is added only when the folder path lacks one, so a path that already
            ' ends in a backslash does not get two.
            If Not sDir.EndsWith("\") Then sDir &= "\"
            sFile = sDir & sForm & ".html"

            Call clsSysAPI.OpenDocument("open", sFile)
        Catch ex As Exception
            ' The message shows sForm after it was stripped and extended with sPart, followed by
            ' sPart again.
            MsgBox("Error displaying help for '" & sForm & "." & sPart & "': " & ex.Message)
        End Try

    End Sub

End Module
