' Keeps application settings from the OPTIONS table in two in-memory hashtables keyed by option
' name: one holds the text value and the other holds the row id. The first GetOption call loads
' every row, and later reads come from memory. SetOption writes each change to both the cache and
' the database, and it deletes the row when the value becomes empty. Integer and per-contact
' bit-flag helpers are built on GetOption and SetOption, so each flag write reads the current
' number, changes one bit and stores the result back as text.
Option Explicit On 
Imports InTheHand.Data
Imports System.Collections


Module modOptions
    ''' <summary>
    ''' Stays Nothing until the first GetOption call, which uses that state to trigger LoadOptions.
    ''' SetOption does not load, so it relies on an earlier read.
    ''' </summary>
    Private htOptions As Hashtable = Nothing
    ''' <summary>
    ''' Maps each option name to its OPTIONS row id, so that updates and deletes target a single
    ''' row.
    ''' </summary>
    Private htOptID As Hashtable = Nothing

    ''' <summary>
    ''' Rebuilds both caches from scratch. A NULL OPT_VALUE is cached as an empty string, and when
    ''' several rows share a name, the last row read wins in both maps.
    ''' </summary>
    Private Sub LoadOptions()
        htOptions = New Hashtable
        htOptID = New Hashtable
        Dim Records As Adoce.Recordset
        Dim sSQL As String
        Dim sName As String, sValue As String
        sSQL = "SELECT * from OPTIONS"
        Records = AdoSelect(sSQL)
        While Not Records.EOF
            sName = CStr(Records.Fields("OPT_NAME").Value)
            If Not IsDBNull(Records.Fields("OPT_VALUE").Value) Then
                sValue = CStr(Records.Fields("OPT_VALUE").Value)
            Else
                sValue = ""
            End If
            If Not htOptions.ContainsKey(sName) Then
                htOptions.Add(sName, sValue)
                htOptID.Add(sName, Records.Fields("OPT_ID").Value)
            Else
                htOptions(sName) = sValue
                htOptID(sName) = Records.Fields("OPT_ID").Value
            End If
            Records.MoveNext()
        End While
        Records.Close()
        Records = Nothing
    End Sub

    Public Function GetOption(ByVal sName As String) As String
        If htOptions Is Nothing Then Call LoadOptions()
        Dim sValue As String
        If htOptions.ContainsKey(sName) Then
            sValue = CStr(htOptions(sName))
        Else
            sValue = ""
        End If
        GetOption = sValue
    End Function

    Public Sub SetOption(ByVal sName As String, ByVal sValue As String)
        Dim Records As Adoce.Recordset
        Dim sSQL As String
        ' An empty value removes the option, a changed non-empty value updates the row, and an
        ' unchanged value does nothing. An unknown name with an empty value is ignored.
        If htOptions.ContainsKey(sName) Then
            If htOptions(sName) <> sValue Then
                Dim iID As Integer = CInt(htOptID(sName))
                If Len(sValue) > 0 Then
                    htOptions(sName) = sValue
                    sSQL = "SELECT * from OPTIONS WHERE OPT_ID = " & CStr(iID)
                    Records = AdoSelectDyn(sSQL)
                    ' If the row is no longer found, only the cache keeps the new value.
                    If Not Records.EOF Then
                        Records.Fields("OPT_VALUE").Value = sValue
                        Records.Update()
                    End If
                    Records.Close()
                Else
                    ' The htOptID entry stays in place, which is why the insert below assigns by
                    ' key instead of calling Add.
                    htOptions.Remove(sName)
                    sSQL = "DELETE FROM OPTIONS WHERE OPT_ID = " & CStr(iID)
                    Call AdoUpdate(sSQL)
                End If
            End If
        ElseIf Len(sValue) > 0 Then
            htOptions.Add(sName, sValue)
            Dim iID As Integer = AdoGetID("OPTIONS")
            htOptID(sName) = iID
            ' Single quotes in the name and value are doubled so they stay inside the SQL
            ' literals.
            sSQL = "INSERT INTO OPTIONS(OPT_ID, OPT_NAME, OPT_VALUE) VALUES(" & CStr(iID) & ", '" & Replace(sName, "'", "''") & "', '" & Replace(sValue, "'", "''") & "')"
            Call AdoUpdate(sSQL)
        End If
    End Sub

    Public Function GetIntOption(ByVal sName As String) As Integer
        Dim sValue As String = GetOption(sName)
        If Len(sValue) > 0 Then
            ' A missing or empty option gives 0; CInt raises an exception for text that is not
            ' numeric.
            GetIntOption = CInt(sValue)
        Else
            GetIntOption = 0
        End If
    End Function

    ''' <summary>
    ''' A set bit means the option is off: bit 2 for companies and bit 1 for other contacts. For
    ''' example, a stored "1" gives True for companies and False otherwise, and a missing option
    ''' gives True for both.
    ''' </summary>
    Public Function GetBoolContactOption(ByVal sName As String, ByVal bCompany As Boolean) As Boolean
        Dim iValue As Integer = GetIntOption(sName)
        Dim iFlag As Integer
        If bCompany Then
            iFlag = 2
        Else
            iFlag = 1
        End If
        If (iValue And iFlag) = 0 Then
            GetBoolContactOption = True
        Else
            GetBoolContactOption = False
        End If
    End Function

    Public Sub SetBoolContactOption(ByVal sName As String, ByVal bValue As Boolean, ByVal bCompany As Boolean)
        Dim sValue As String = GetOption(sName)
        Dim iCurValue As Int32
        If Len(sValue) = 0 Then
            iCurValue = 0
        Else
            iCurValue = CInt(sValue)
        End If
        Dim iFlag As Integer
        If bCompany Then
            iFlag = 2
        Else
            iFlag = 1
        End If
        ' True clears the bit and False sets it. For example, stored "3" with bValue True and
        ' bCompany True gives 3 And Not 2 = 1, which is stored as "1". A result of 0 is stored as
        ' "0" and is not deleted.
        If bValue Then
            iCurValue = iCurValue And (Not iFlag)
        Else
            iCurValue = iCurValue Or iFlag
        End If
        Call SetOption(sName, CStr(iCurValue))
    End Sub

End Module
