' Stands in for the ADOCE database library of the Pocket PC (AdoceConnection, Recordset, LockType).
' The SQL work is done by Mono.Data.Sqlite on a SQLite file. A Recordset reads all its rows at
' Open; AddNew/Update insert the fields set, and Update on a current row writes the fields set
' back to that row, found again by SQLite's rowid.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace InTheHand.Data.Adoce

    Public Enum LockType
        [ReadOnly] = 1
        Optimistic = 3
    End Enum

    Public Class AdoceConnection
        Friend Con As SqliteConnection

        ' Windows path to this machine's form: native SQLite does not see MONO_IOMAP.
        Friend Shared Function LocalPath(ByVal sPath As String) As String
            Return sPath.Replace("\"c, "/"c)
        End Function

        Public Sub Open(ByVal sPath As String)
            Con = New SqliteConnection("Data Source=" & LocalPath(sPath))
            Con.Open()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Con Is Nothing Then Return ConnectionState.Closed
                Return Con.State
            End Get
        End Property

        Public Sub Execute(ByVal sSQL As String)
            Using cmd As New SqliteCommand(sSQL, Con)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If Con IsNot Nothing Then Con.Close()
        End Sub

        Public Sub Dispose()
            Close()
            If Con IsNot Nothing Then Con.Dispose()
            Con = Nothing
        End Sub
    End Class

    Public Class Field
        Private rs As Recordset, i As Integer
        Friend Sub New(ByVal r As Recordset, ByVal n As Integer)
            rs = r : i = n
        End Sub
        Public Property Value As Object
            Get
                Return rs.GetValue(i)
            End Get
            Set(ByVal v As Object)
                rs.SetValue(i, v)
            End Set
        End Property
    End Class

    Public Class Recordset
        Private con As AdoceConnection, sTable As String, sColumns As String
        Private names As String(), rows As List(Of Object()), pos As Integer
        Private cur As Object(), bNew As Boolean, setCols As List(Of Integer)
        Public State As Integer

        ' With one argument: "CREATE DATABASE '<path>'" creates the empty database file.
        Public Sub Open(ByVal sSQL As String)
            IO.File.Create(AdoceConnection.LocalPath(sSQL.Split("'"c)(1))).Dispose()
        End Sub

        ' Reads every row now. A single-table SELECT also reads the rowid, as hidden column 0.
        Public Sub Open(ByVal sSQL As String, ByVal conn As AdoceConnection, ByVal lock As LockType, ByVal cmdType As CommandType)
            ' The lock and cmdType arguments are not used, so a recordset opened as ReadOnly still
            ' accepts field changes and Update here, whereas ADO refuses to change a read-only
            ' recordset.
            Close()
            con = conn
            Dim m As Match = Regex.Match(sSQL, "^\s*SELECT\s+(?!DISTINCT\b)(([^(]*?)\sFROM\s+(\w+)\s*((WHERE|ORDER)\b.*)?)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            sTable = If(m.Success, m.Groups(3).Value, Nothing)
            sColumns = m.Groups(2).Value
            If m.Success Then sSQL = "SELECT rowid AS _rowid_, " & m.Groups(1).Value
            rows = Load(sSQL)
            pos = 0 : State = 1
        End Sub

        Private Function Load(ByVal sSQL As String) As List(Of Object())
            Dim k As Integer = If(sTable Is Nothing, 0, 1), lst As New List(Of Object())
            Using cmd As New SqliteCommand(sSQL, con.Con), rd As SqliteDataReader = cmd.ExecuteReader()
                ReDim names(rd.FieldCount - 1)
                For c As Integer = 0 To rd.FieldCount - 1 : names(c) = rd.GetName(c) : Next
                While rd.Read()
                    Dim row(rd.FieldCount - 1) As Object
                    For c As Integer = 0 To rd.FieldCount - 1
                        row(c) = rd.GetValue(c)
                        ' SQLite integers come as Int64; the program expects Integer.
                        If TypeOf row(c) Is Long AndAlso c >= k Then row(c) = CInt(row(c))
                    Next
                    lst.Add(row)
                End While
            End Using
            Return lst
        End Function

        Public Sub Close()
            rows = Nothing : cur = Nothing : State = 0
        End Sub

        Public Sub Dispose()
            Close()
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return pos >= rows.Count
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return rows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            ' Like MoveNext, this discards fields set but not yet written with Update, whereas ADO
            ' saves a pending edit when the cursor leaves the record.
            pos = 0 : cur = Nothing
        End Sub

        Public Sub MoveNext()
            ' Moving drops any fields set since the last Update instead of saving them as ADO does
            ' on leaving an edited record. Calling it at EOF simply pushes pos further past the
            ' end, where ADO raises an error.
            pos += 1 : cur = Nothing
        End Sub

        Public Sub AddNew()
            ReDim cur(names.Length - 1)
            For c As Integer = 0 To cur.Length - 1 : cur(c) = DBNull.Value : Next
            bNew = True : setCols = New List(Of Integer)
        End Sub

        Public ReadOnly Property Fields(ByVal oKey As Object) As Field
            Get
                Dim n As Integer
                If TypeOf oKey Is String Then
                    n = Array.FindIndex(names, Function(s) String.Compare(s, CStr(oKey), True) = 0)
                    If n < 0 Then Throw New IndexOutOfRangeException("No field " & CStr(oKey))
                Else
                    n = CInt(oKey) + If(sTable Is Nothing, 0, 1)
                End If
                Return New Field(Me, n)
            End Get
        End Property

        Friend Function GetValue(ByVal n As Integer) As Object
            If cur IsNot Nothing Then Return cur(n)
            Return rows(pos)(n)
        End Function

        Friend Sub SetValue(ByVal n As Integer, ByVal v As Object)
            If cur Is Nothing Then cur = CType(rows(pos).Clone(), Object()) : bNew = False : setCols = New List(Of Integer)
            cur(n) = If(v Is Nothing, DBNull.Value, v)
            If Not setCols.Contains(n) Then setCols.Add(n)
        End Sub

        ' Inserts the new row, or writes the fields set back to the current row by its rowid.
        Public Sub Update()
            If cur Is Nothing Then Exit Sub
            Using cmd As New SqliteCommand("", con.Con)
                Dim sCols As New List(Of String), sVals As New List(Of String)
                For Each c As Integer In setCols
                    cmd.Parameters.AddWithValue("@p" & c, cur(c))
                    sCols.Add("""" & names(c) & """") : sVals.Add("@p" & c)
                Next
                If bNew Then
                    cmd.CommandText = "INSERT INTO " & sTable & " (" & String.Join(", ", sCols) & ") VALUES (" & String.Join(", ", sVals) & ")"
                    cmd.ExecuteNonQuery()
                    ' Read back, so columns left out show their defaults.
                    rows.Add(Load("SELECT rowid AS _rowid_, " & sColumns & " FROM " & sTable & " WHERE rowid = last_insert_rowid()")(0))
                    pos = rows.Count - 1
                Else
                    For j As Integer = 0 To sCols.Count - 1 : sCols(j) &= " = " & sVals(j) : Next
                    cmd.CommandText = "UPDATE " & sTable & " SET " & String.Join(", ", sCols) & " WHERE rowid = " & CStr(cur(0))
                    cmd.ExecuteNonQuery()
                    rows(pos) = cur
                End If
            End Using
            cur = Nothing
        End Sub
    End Class

End Namespace
