Option Strict Off
Option Explicit On


Imports System.IO
Imports InTheHand
Imports InTheHand.Data.Adoce

Module modAdoDb

    ''' <summary>
    ''' Compared with Recordset.State, which this module reads as an integer.
    ''' </summary>
    Private Const adStateOpen As Integer = 1
    Private adoCon As AdoceConnection = Nothing
    Public adors As Recordset = Nothing
    Private cdbPath As String

    ''' <summary>
    ''' Builds the database from the table script only when the file is missing, then opens the
    ''' shared connection and recordset. Must run before any other call here, because those
    ''' calls use adoCon and adors without checking for Nothing.
    ''' </summary>
    Public Sub InitADO(ByRef sCdbPath As String, ByRef sTdbpath As String, ByRef lbl As Label, ByVal bOverwrite As Boolean)


        ' Copy Ado Dll to the appropriate location if needed
        CopyAdoDllAsNeeded()

        If Not File.Exists(sCdbPath) Then
            ' When creation fails, the connection is left unopened and cdbPath unset. The
            ' caller learns of it only through sErrMsg.
            If Not CreateCDB(sCdbPath, sTdbpath, lbl, bOverwrite) Then ' This should return False when you skip re-creating
                sErrMsg = "Database failed to create!"
                Exit Sub
            End If
        End If

        adoCon = New AdoceConnection
        adoCon.Open((sCdbPath))

        adors = New Recordset

        ' Kept so that GetAdoCon can reopen the same file after the connection has been
        ' closed.
        cdbPath = sCdbPath
    End Sub

    Public Sub TermADO()
        Try
            ' *MUST* Close the RS first, Otherwise "Endscene(E_FAIL)" error when the form displaying it closes.
            ' *MUST* Close the Recordset before Closing the Connection (or an error is generated about the connection being busy)
            If Not adors Is Nothing AndAlso adors.State = adStateOpen Then
                adors.Close()
            End If

            If Not adoCon Is Nothing AndAlso (adoCon.State = ConnectionState.Open Or adoCon.State = ConnectionState.Fetching Or adoCon.State = ConnectionState.Executing) Then
                adoCon.Close()
            End If
        Catch ex As Exception
            MsgBox("Error closing database: " & ex.Message)
        Finally
            ' Runs even when closing failed, so both objects are always released and set to
            ' Nothing.
            If Not adors Is Nothing Then
                adors.Dispose()
            End If
            adors = Nothing

            If Not adoCon Is Nothing Then
                adoCon.Dispose()
            End If
            adoCon = Nothing
        End Try

    End Sub

    Public Function GetCdbPath() As String
        Return cdbPath
    End Function

    Public Function GetAdoCon() As AdoceConnection
        With adoCon
            ' Reopens a closed connection on demand. Throws if InitADO never created adoCon.
            If .State <> ConnectionState.Open And .State <> ConnectionState.Fetching And .State <> ConnectionState.Executing Then
                adoCon.Open(cdbPath)
            End If
        End With
        Return adoCon
    End Function

    Public Function AdoSelect(ByVal sSelectSQL As String) As Recordset

        ' Every select reuses the single shared adors. Calling again closes the recordset
        ' returned by the previous call, so callers must finish with one result before asking
        ' for another.
        If adors.State = adStateOpen Then
            adors.Close()
        End If
        adors.Open(sSelectSQL, GetAdoCon, LockType.ReadOnly, CommandType.Text)
        ' You can't access after the Recordset is closed, so have to process inside the procedure from here
        Return adors
    End Function
    Public Function AdoSelectDyn(ByVal sSelectSQL As String) As Recordset
        If adors.State = adStateOpen Then
            adors.Close()
        End If
        adors.Open(sSelectSQL, GetAdoCon, LockType.Optimistic, CommandType.Text)
        ' You can't access after the Recordset is closed, so have to process inside the procedure from here
        Return adors
    End Function

    Public Sub AdoUpdate(ByVal sUpdateSQL As String)
        GetAdoCon.Execute(sUpdateSQL)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the query yields no rows, because the function value is never
    ''' assigned then.
    ''' </summary>
    Public Function AdoGetFirstField(ByVal sSelectSQL As String) As Object
        'Return first field of first row from passed recordset
        AdoSelect(sSelectSQL)
        If Not adors.EOF Then
            AdoGetFirstField = adors.Fields(0).Value
        End If
        adors.Close()
    End Function

    Public Function AdoGetRowCount(ByRef sSelectSQL As String) As Integer
        AdoSelect(sSelectSQL)
        If adors.EOF Then
            AdoGetRowCount = 0
        Else
            ' The recordset is closed below, so only the count leaves this function.
            AdoGetRowCount = adors.Count
        End If
        adors.Close()
    End Function

    Public Function AdoCreateRS() As Recordset
        Return New Recordset
    End Function

    Public Function AdoGetID(ByRef sTblName As String) As Integer
        Dim i As Integer, sChar As String, sName As String

        'Code to pick up table name to use a prefix for GUID/Counter
        If Mid(sTblName, 1, 7) = "SELECT " Then
            ' The match is case-sensitive. The name is the text after the first "FROM " up to
            ' a space, tab, CR, LF or the end of the string, e.g. "SELECT * FROM Items WHERE"
            ' gives "Items".
            i = InStr(1, sTblName, "FROM ")
            If i > 0 Then
                i = i + 5
                sChar = Mid(sTblName, i, 1)
                Do Until sChar = " " Or sChar = Chr(10) Or sChar = Chr(13) Or sChar = Chr(9) Or sChar = ""
                    sName = sName & sChar
                    i = i + 1
                    ' Mid returns "" past the end of the string, which ends the loop.
                    sChar = Mid(sTblName, i, 1)
                Loop
            Else
                sName = sTblName
            End If
        Else
            sName = sTblName
        End If

        'Create a GUID/Counter for use as unique ID field for any table
        AdoGetID = (Rnd() * 2147483647L)

    End Function


    Private Function CreateCDB(ByRef sCdbPath As String, ByVal sTdbPath As String, ByRef lbl As Label, ByVal bOverwrite As Boolean) As Boolean
        Dim rsAdoCe As Recordset = Nothing
        Dim adoCE As AdoceConnection = Nothing
        Dim srTdb As StreamReader = Nothing
        Dim sLine As String

        Try

            If File.Exists(sCdbPath) Then
                ' Leaving here returns False, because CreateCDB has not been assigned yet.
                If bOverwrite = False Or MsgBox("Overwrite database " & sCdbPath & " ?", MsgBoxStyle.YesNoCancel, "Database already exists") <> MsgBoxResult.Yes Then
                    ' Not an error, the CDB may already exist, that's desirable if you don't want to reload debug data each time
                    Exit Function
                End If
                File.Delete(sCdbPath)
                lbl.Text = "Database deleted!"
                ' DoEvents lets the label repaint while this long step blocks the UI thread.
                Application.DoEvents()
            End If

            lbl.Text = "Creating database ..."
            Application.DoEvents()
            rsAdoCe = New Recordset
            rsAdoCe.Open("CREATE DATABASE '" & sCdbPath & "'")
            rsAdoCe.Dispose()
            rsAdoCe = Nothing
            lbl.Text = "Database created!"
            Application.DoEvents()

            adoCE = New AdoceConnection
            adoCE.Open((sCdbPath))

            lbl.Text = "Database opened!"
            Application.DoEvents()

            srTdb = New StreamReader(sTdbPath)

            lbl.Text = "Creating tables..."
            Application.DoEvents()

            ' Each non-empty script line is executed as one whole statement, so a statement
            ' cannot span lines. A line starting with "End " stops the script, and DROP TABLE
            ' lines are skipped because the database is new.
            Do


                sLine = srTdb.ReadLine()

                If sLine Is Nothing Then Exit Do

                If Mid(sLine, 1, 4) = "End " Then
                    Exit Do
                ElseIf Len(sLine) = 0 Then
                    ' Quietly continue here
                ElseIf Mid(sLine, 1, 11) = "DROP TABLE " Then
                    ' Quietly continue here
                Else
                    adoCE.Execute(sLine)
                End If
            Loop Until sLine Is Nothing

            lbl.Text = "All tables created!"
            Application.DoEvents()

        Catch ex As Exception
            MsgBox("Error creating database: " & ex.Message)
            ' The Finally block still closes the reader and the connection before the False is
            ' returned.
            CreateCDB = False
            Exit Function
        Finally
            If Not srTdb Is Nothing Then
                srTdb.Close()
                srTdb = Nothing
            End If
            If Not rsAdoCe Is Nothing Then
                rsAdoCe.Dispose()
                rsAdoCe = Nothing
            End If
            If Not adoCE Is Nothing Then
                adoCE.Close()
                adoCE.Dispose()
                adoCE = Nothing
            End If

        End Try

        CreateCDB = True

    End Function

    ''' <summary>
    ''' Walks from the first row and stops on a match, leaving rs on that row, or at EOF when
    ''' nothing matches. CInt throws on a null field value.
    ''' </summary>
    Public Function AdoFind(ByRef rs As Recordset, ByRef sFieldName As String, ByVal vLookupValue As Integer) As Boolean
        ' Return True if passed lookup value exists as value in passed field name in passed recordset
        Dim bFoundIt As Boolean

        If rs.Count = 0 Then
            AdoFind = False
            Exit Function
        Else
            rs.MoveFirst()
            bFoundIt = False
            Do While rs.EOF = False
                If CInt(rs.Fields(sFieldName).Value) = vLookupValue Then
                    bFoundIt = True
                    Exit Do
                Else
                    rs.MoveNext()
                End If
            Loop
        End If

        AdoFind = bFoundIt

    End Function

    ''' <summary>
    ''' Failures are only reported in a message box, so InitADO goes on to open the database
    ''' regardless.
    ''' </summary>
    Private Sub CopyAdoDllAsNeeded()

        Try
            Const sDestPath As String = "\Windows\adocedb30.dll"

            ' The PPC (ARM) version of the original adocedb30.dll is only 72,279 bytes.
            ' The device install copies a newer one of about 253k
            ' as a result the original in the Windows directory gets corrupted.
            ' Therefore, this proc will check the byte size of the copy on the Windows directory
            ' and if the original 72,279-byte version, it will copy over a fresh version.
            ' If the original version is not present, it is a sign that an install was run after the
            ' corrupted version was recreated, so the latest downloaded version is correct - leave it.

            ' Populate sSourcePath by using the executable path and augmenting it 
            ' with the file name of the non-device install copy of the DLL.
            Dim sSourcePath As String

            sSourcePath = System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase
            sSourcePath = Path.GetDirectoryName(sSourcePath)

            If Not sSourcePath.EndsWith("\") Then
                sSourcePath &= "\"
            End If

            sSourcePath &= "adocedb30.~dll"

            ' The source file is looked for beside the executing assembly as "adocedb30.~dll".
            If Not File.Exists(sSourcePath) Then
                Exit Sub ' We can only possibly copy from source if it is in the executing directory
            End If

            If File.Exists(sDestPath) Then
                Dim fiOriginal As New FileInfo(sSourcePath)
                Dim fiDest As New FileInfo(sDestPath)

                ' The original version was 72,279 bytes long (Can replace with this version)
                ' The version with the corrupted device install copied over is 253k (need to keep)
                ' Therefore, we will copy this latest version to sDestPath when needed

                ' Check destination version
                If fiDest.Length = 72279 Then
                    ' No need to replace the original version in the destination directory if it is there
                    Exit Sub
                ElseIf fiOriginal.Length = fiDest.Length Then
                    ' Original version not present, we are OK with this one
                    Exit Sub
                End If

                fiOriginal = Nothing
                fiDest = Nothing
            End If

            File.Copy(sSourcePath, sDestPath, True)
            MsgBox("Correct 'adocedb30.dll' copied to system directory!")
        Catch ex As Exception
            MsgBox("Couldn't copy original adocedb30.dll: " & ex.Message)
        End Try


    End Sub

End Module
