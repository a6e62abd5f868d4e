' Wraps coredll calls for two jobs: opening a document through ShellExecuteEx, and reading every
' record of a system property database. ReadSysDatabase builds a GUID block with
' CreateInvalidGuid, opens the database with OpenSysDatabase, then calls ReadNextSysRecord until
' it reports a record ID of 0. ExtractSysRecordFields decodes each copied native record into a
' list of FieldInfo values. GetValidSysCategories runs this on the categories database and picks
' fields by ID through GetFieldIndex. Errors are shown with MsgBox and not rethrown, so callers
' get partial or empty results.
Imports System.Runtime.InteropServices

Public Class clsSysAPI

    Private Const LMEM_ZEROINIT = &H40 ' &H40 = &H0040

    Private Const SEE_MASK_INVOKEIDLIST = &HC
    Private Const SEE_MASK_FLAG_NO_UI = &H400

    Public Declare Function ShellExecuteEx Lib "coredll" Alias "ShellExecuteEx" (ByRef ex As SHELLEXECUTEINFO) As Integer
    Public Declare Function LocalAlloc Lib "coredll" Alias "LocalAlloc" (ByVal flags As Integer, ByVal size As Integer) As IntPtr
    Public Declare Sub LocalFree Lib "coredll" Alias "LocalFree" (ByVal ptr As IntPtr)

    Public Declare Function FindWindow Lib "coredll" Alias "FindWindow" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Function GetActiveWindow Lib "coredll" Alias "GetActiveWindow" () As IntPtr
    Public Declare Function SetActiveWindow Lib "coredll" Alias "SetActiveWindow" (ByVal hWnd As IntPtr) As IntPtr
    Public Declare Function GetCapture Lib "coredll" Alias "GetCapture" () As IntPtr
    Public Declare Function SetForegroundWindow Lib "coredll" Alias "SetForegroundWindow" (ByVal hWnd As IntPtr) As Integer
    Public Declare Function CeOpenDatabaseEx Lib "coredll" Alias "CeOpenDatabaseEx" (ByVal pceguid As IntPtr, ByRef poid As Integer, ByVal lpszName As IntPtr, ByVal propid As Integer, ByVal dwFlags As Integer, ByVal pRequest As Integer) As Integer
    Public Declare Function CloseHandle Lib "coredll" Alias "CloseHandle" (ByVal hObject As Integer) As Integer
    Public Declare Function CeReadRecordPropsEx Lib "coredll" Alias "CeReadRecordPropsEx" (ByVal hDbase As Integer, ByVal dwFlags As Integer, ByRef lpcPropID As Integer, ByVal rgPropID As Integer, ByRef lplpBuffer As IntPtr, ByRef lpcbBuffer As Integer, ByVal hHeap As Integer) As Integer

    Public Const CEVT_I2 As Integer = 2
    Public Const CEVT_UI2 As Integer = 18
    Public Const CEVT_I4 As Integer = 3
    Public Const CEVT_UI4 As Integer = 19
    Public Const CEVT_FILETIME As Integer = 64
    Public Const CEVT_LPWSTR As Integer = 31
    Public Const CEVT_BLOB As Integer = 65
    Public Const CEVT_BOOL As Integer = 11
    Public Const CEVT_R8 As Integer = 5

    ''' <summary>
    ''' One decoded property: iValue holds I2, I4 and BOOL values, uiValue holds UI2 and UI4,
    ''' ui64Value holds FILETIME and the raw R8 bits, sValue holds LPWSTR and btVal holds BLOB.
    ''' </summary>
    Public Structure FieldInfo
        Dim iType As Integer
        Dim iFieldID As Integer
        Dim bIsNull As Boolean
        Dim iValue As Integer
        Dim uiValue As Long
        Dim i64Value As Long
        Dim ui64Value As Decimal
        Dim sValue As String
        Dim btVal() As Byte
    End Structure

    <StructLayout(LayoutKind.Sequential)> Structure SHELLEXECUTEINFO

        Public cbSize As UInt32
        Public fMask As UInt32
        Public hwnd As IntPtr
        Public lpVerb As IntPtr
        Public lpFile As IntPtr
        Public lpParameters As IntPtr
        Public lpDirectory As IntPtr
        Public nShow As UInt32
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        Public lpClass As IntPtr
        Public hkeyClass As IntPtr
        Public dwHotKey As UInt32
        Public hIcon As IntPtr
        Public hProcess As IntPtr

    End Structure

    ''' <summary>
    ''' Copies both strings into zero-filled native memory, passes them to ShellExecuteEx and frees
    ''' them after the call; failure shows the error code and does not throw.
    ''' </summary>
    Public Shared Sub OpenDocument(ByVal sVerb As String, ByVal sDocName As String)

        Dim iRetVal As Integer
        Dim iVerbLen As Integer
        Dim iDocLen As Integer
        Dim lpV As IntPtr
        Dim lpD As IntPtr
        Dim exInfo As SHELLEXECUTEINFO

        ' UTF-16 bytes plus a two-byte terminator, so verb "open" gives 10; only length minus 2 is
        ' copied, and the terminator stays zero from LMEM_ZEROINIT.
        iVerbLen = Len(sVerb) * 2 + 2
        iDocLen = sDocName.Length * 2 + 2

        lpV = LocalAlloc(LMEM_ZEROINIT, iVerbLen)
        lpD = LocalAlloc(LMEM_ZEROINIT, iDocLen)

        ' Note: because this should not take any parameters, 
        ' there are no filling lpParameters
        ' ie, ' it does not have to have to be "NSZ", but leave it as "SZ".
        System.Runtime.InteropServices.Marshal.Copy(System.Text.Encoding.Unicode.GetBytes(sVerb), 0, lpV, iVerbLen - 2)
        System.Runtime.InteropServices.Marshal.Copy(System.Text.Encoding.Unicode.GetBytes(sDocName), 0, lpD, iDocLen - 2)

        exInfo = New SHELLEXECUTEINFO

        ' 60 is the size of this 15-member structure when IntPtr is 4 bytes.
        exInfo.cbSize = Convert.ToUInt32(60)
        exInfo.dwHotKey = Convert.ToUInt32(0)
        exInfo.fMask = Convert.ToUInt32(0)
        exInfo.hIcon = IntPtr.Zero
        exInfo.hInstApp = IntPtr.Zero
        exInfo.hwnd = IntPtr.Zero
        exInfo.hProcess = IntPtr.Zero
        exInfo.lpClass = IntPtr.Zero
        exInfo.lpDirectory = IntPtr.Zero
        exInfo.lpIDList = IntPtr.Zero
        exInfo.lpParameters = IntPtr.Zero
        exInfo.lpVerb = lpV
        exInfo.nShow = Convert.ToUInt32(0)
        exInfo.lpFile = lpD

        ' Nonzero means success; on failure the last Win32 error is shown in hex.
        iRetVal = ShellExecuteEx(exInfo)
        If iRetVal = 0 Then
            MsgBox("Error opening document '" & sDocName & "' Error code: 0x" & Hex(Marshal.GetLastWin32Error()))
        End If

        LocalFree(lpD)
        LocalFree(lpV)

    End Sub
    ''' <summary>
    ''' Returns a LocalAlloc block of 16 bytes with every bit set, which the caller must free with
    ''' LocalFree; after an exception it returns whatever pointer exists, possibly IntPtr.Zero.
    ''' </summary>
    Public Shared Function CreateInvalidGuid() As IntPtr

        Dim pguid As IntPtr = IntPtr.Zero
        Dim guid() As Integer

        Try
            ' Four Integers of 4 bytes each give the 16-byte block; &HFFFFFFFF is Integer -1, so
            ' every byte becomes 0xFF.
            ReDim guid(3)
            guid(0) = &HFFFFFFFF
            guid(1) = &HFFFFFFFF
            guid(2) = &HFFFFFFFF
            guid(3) = &HFFFFFFFF

            ' allocate the space for the GUID
            pguid = LocalAlloc(LMEM_ZEROINIT, guid.Length * Marshal.SizeOf(guid(0).[GetType]()))

            ' copy the array into unmanaged memory for pguid
            Marshal.Copy(guid, 0, pguid, guid.Length)

        Catch ex As Exception
            MsgBox("Error creating invalid guid: " & ex.Message)
        End Try

        Return pguid

    End Function
    ''' <summary>
    ''' Takes the low byte of each two-byte unit from iIndex on and stops at the first zero low byte
    ''' or at the buffer end. For example, the bytes 41 00 42 00 00 00 give "AB". High bytes are
    ''' never read.
    ''' </summary>
    Public Shared Function AsciizToString(ByRef btBuf() As Byte, ByVal iIndex As Integer) As String

        Dim s As String
        Dim i As Integer

        s = ""
        For i = iIndex To btBuf.Length - 1 Step 2
            If btBuf(i) <> 0 Then
                s = s & Chr(btBuf(i))
            Else
                Exit For
            End If

        Next

        Return s

    End Function
    ''' <summary>
    ''' Returns the handle from CeOpenDatabaseEx, or -1 if an exception occurs first. iOID is ByVal
    ''' here, so a value the API writes back does not reach the caller.
    ''' </summary>
    Public Shared Function OpenSysDatabase(ByVal iOID As Integer, ByVal sDbName As String, ByVal pGuid As IntPtr) As Integer

        Dim iOpen As Integer
        Dim lpDbName As IntPtr
        Dim iStrLen As Integer

        iOpen = -1

        Try
            iStrLen = Len(sDbName) * 2 + 2
            lpDbName = LocalAlloc(LMEM_ZEROINIT, iStrLen)

            System.Runtime.InteropServices.Marshal.Copy(System.Text.Encoding.Unicode.GetBytes(sDbName), 0, lpDbName, iStrLen - 2)
            iOpen = CeOpenDatabaseEx(pGuid, iOID, lpDbName, 0, 1, 0)

            LocalFree(lpDbName)

        Catch ex As Exception
            MsgBox("Error opening database '" & sDbName & "': " & ex.Message)
        End Try

        OpenSysDatabase = iOpen

    End Function
    ''' <summary>
    ''' Decodes iNumFields 16-byte entries from a copy of the native record. Each entry holds the
    ''' type in bytes 0-1, the ID in 2-3, the flags in 6-7 and the value or a pointer in 8-15, all
    ''' little-endian. iBufAddress, the native buffer's address, is subtracted from those pointers
    ''' to turn them into indexes into btBuf.
    ''' </summary>
    Private Shared Function ExtractSysRecordFields(ByRef btBuf() As Byte, ByVal iBufAddress As Integer, ByVal iNumFields As Integer) As ArrayList

        Dim alFields As New ArrayList
        Dim i As Integer
        Dim iIndex As Integer
        Dim f As New FieldInfo
        Dim iFlags As Integer
        Dim lByteCount As Integer
        Dim lAbsVal As Integer

        iIndex = 0

        For i = 1 To iNumFields

            Try
                f = New FieldInfo

                ' Extract a field
                f.iType = btBuf(iIndex) + btBuf(iIndex + 1) * 256
                f.iFieldID = btBuf(iIndex + 2) + btBuf(iIndex + 3) * 256

                iFlags = btBuf(iIndex + 6) + btBuf(iIndex + 7) * 256
                ' A flags word of exactly 256 marks the field as null, and its value bytes are
                ' then not read.
                If iFlags = 256 Then
                    f.bIsNull = True
                Else

                    Select Case f.iType

                        Case CEVT_I2
                            ' Takes the low 15 bits, then subtracts 0x8000 if the sign bit is set:
                            ' bytes FE FF give 254 + 127*256 = 32766, and 32766 - 32768 = -2.
                            f.iValue = btBuf(iIndex + 8)
                            f.iValue = f.iValue + (btBuf(iIndex + 9) And &H7F) * 256
                            If (btBuf(iIndex + 9) And &H80) Then
                                f.iValue = f.iValue - &H8000
                            End If

                        Case CEVT_UI2
                            f.uiValue = btBuf(iIndex + 8)
                            f.uiValue = f.uiValue + btBuf(iIndex + 9) * 256

                        Case CEVT_I4
                            ' Summing only the low 31 bits keeps the Integer from overflowing; the
                            ' sign bit is added back as Integer.MinValue, so FF FF FF FF gives
                            ' 2147483647 + (-2147483648) = -1.
                            f.iValue = btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256
                            f.iValue = f.iValue + (btBuf(iIndex + 10) * 256 * 256 + (btBuf(iIndex + 11) And &H7F) * 256 * 256 * 256)
                            If (btBuf(iIndex + 11) And &H80) Then
                                f.iValue = f.iValue + Integer.MinValue
                            End If

                        Case CEVT_UI4
                            ' Long multipliers let values above Integer.MaxValue fit: 00 00 00 80
                            ' gives 128 * 16777216 = 2147483648.
                            f.uiValue = btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256
                            f.uiValue = f.uiValue + (btBuf(iIndex + 10) * 65536L + btBuf(iIndex + 11) * 16777216L)

                            ' Note - this will not be correct for negatives!!!
                        Case CEVT_FILETIME
                            ' Weights byte k (0 to 7) by 256^k and keeps the sum in the Decimal
                            ' ui64Value.
                            f.ui64Value = btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 10) * 256 * 256 + btBuf(iIndex + 11) * 16777216L)
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 12) * 65536L * 65536L + btBuf(iIndex + 13) * 65536L * 16777216L)
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 14) * 16777216L * 16777216L + btBuf(iIndex + 15) * 65536L * 65536L * 16777216L)

                        Case CEVT_LPWSTR
                            ' Bytes 8-11 are the string's native address; with the buffer at
                            ' 0x1000, address 0x1040 becomes index 64 in btBuf.
                            lAbsVal = btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256 + btBuf(iIndex + 10) * 256 * 256 + (btBuf(iIndex + 11) And &H7F) * 256 * 256 * 256
                            lAbsVal = lAbsVal - iBufAddress
                            f.sValue = AsciizToString(btBuf, lAbsVal)

                        Case CEVT_BLOB
                            ' Bytes 8-11 give the byte count, and bytes 12-15 give the data's
                            ' address, rebased as for LPWSTR; a count of 0 gives an empty btVal.
                            lByteCount = (btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256 + btBuf(iIndex + 10) * 256 * 256 + (btBuf(iIndex + 11) And &H7F) * 256 * 256 * 256)
                            lAbsVal = btBuf(iIndex + 12) + btBuf(iIndex + 13) * 256 + btBuf(iIndex + 14) * 256 * 256 + (btBuf(iIndex + 15) And &H7F) * 256 * 256 * 256
                            lAbsVal = lAbsVal - iBufAddress
                            ReDim f.btVal(lByteCount - 1)
                            Array.Copy(btBuf, lAbsVal, f.btVal, 0, lByteCount)

                        Case CEVT_BOOL
                            ' Reads like I2, but adds 0x8000 for the top bit instead of
                            ' subtracting it, so 00 80 gives 32768 and 01 00 gives 1.
                            f.iValue = btBuf(iIndex + 8) + (btBuf(iIndex + 9) And &H7F) * 256
                            If (btBuf(iIndex + 9) And &H80) Then
                                f.iValue = f.iValue + &H8000
                            End If

                        ' The eight bytes are kept as raw bits in ui64Value and are not converted
                        ' to a Double. The top byte is multiplied as a Decimal, since 0x80 * 2^56
                        ' (the sign bit of a negative double) does not fit in a Long.
                        Case CEVT_R8
                            f.ui64Value = btBuf(iIndex + 8) + btBuf(iIndex + 9) * 256
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 10) * 256 * 256 + btBuf(iIndex + 11) * 16777216L)
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 12) * 65536L * 65536L + btBuf(iIndex + 13) * 65536L * 16777216L)
                            f.ui64Value = f.ui64Value + (btBuf(iIndex + 14) * 16777216L * 16777216L + btBuf(iIndex + 15) * 65536D * 65536L * 16777216L)

                    End Select

                End If

                alFields.Add(f)

            Catch ex As Exception
                MsgBox("Error extracting record field " & i & ": " & ex.Message)

            End Try

            ' This advances even after a failed entry, so that entry is skipped and the later
            ' entries keep their offsets.
            iIndex = iIndex + 16

        Next

        ExtractSysRecordFields = alFields

    End Function
    ''' <summary>
    ''' Has CeReadRecordPropsEx allocate the buffer, because it passes a null pointer and size 0. It
    ''' then copies the buffer into a managed array, frees the native one and decodes the copy. iOID
    ''' receives the record ID, and 0 means no record was read. The function returns Nothing in that
    ''' case and after an exception.
    ''' </summary>
    Public Shared Function ReadNextSysRecord(ByVal iDbHandle As Integer, ByRef iOID As Integer) As ArrayList

        Dim iPropCount As Integer
        Dim iBufSize As Integer
        Dim lpBuf As IntPtr
        Dim btBuf() As Byte

        Dim alFields As ArrayList

        Try
            iPropCount = 0 ' returns number of props read
            iBufSize = 0 ' return buf size
            lpBuf = IntPtr.Zero ' null pointer

            ' Read in a record from the database
            iOID = CeReadRecordPropsEx(iDbHandle, 1, iPropCount, 0, lpBuf, iBufSize, 0)

            ' If read was successful
            If iOID <> 0 Then

                ReDim btBuf(iBufSize - 1)
                Marshal.Copy(lpBuf, btBuf, 0, iBufSize)

                ' Free the buf handle
                If Not lpBuf.Equals(IntPtr.Zero) Then
                    LocalFree(lpBuf)
                End If

                ' Only the numeric address of the freed buffer is used, to rebase the 4-byte
                ' pointers inside the managed copy.
                alFields = ExtractSysRecordFields(btBuf, lpBuf.ToInt32, iPropCount)
                Return alFields

            End If

        Catch ex As Exception
            MsgBox("Error reading record data: " & ex.Message)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the field lists of all records read, in read order, or an empty list if the database
    ''' cannot be opened; the GUID block is freed in Finally in every case.
    ''' </summary>
    Public Shared Function ReadSysDatabase(ByVal sDbName As String) As ArrayList

        Dim alRecords As New ArrayList
        Dim iOID As Integer
        Dim pGuid As IntPtr
        Dim iDbHandle As Integer
        Dim iRetVal As Integer
        Dim alFields As ArrayList

        pGuid = IntPtr.Zero
        iOID = 0

        Try
            pGuid = CreateInvalidGuid()

            iDbHandle = OpenSysDatabase(iOID, sDbName, pGuid)

            ' Both 0 and the -1 that OpenSysDatabase returns after an exception count as no
            ' handle.
            If iDbHandle <> 0 And iDbHandle <> -1 Then

                ' Read the records
                Dim lRecID As Integer = 0
                ' This is a read-ahead loop. A list is added only after its read returned a
                ' nonzero ID, so the final read that returns 0 adds nothing.
                alFields = ReadNextSysRecord(iDbHandle, lRecID)
                While lRecID <> 0
                    ' Add the collection to the list of records
                    alRecords.Add(alFields)
                    alFields = ReadNextSysRecord(iDbHandle, lRecID)
                End While

                ' Close this database handle
                iRetVal = CloseHandle(iDbHandle)

            End If

        Catch ex As Exception
            MsgBox("Error reading database '" & sDbName & "': " & ex.Message)

        Finally
            If Not pGuid.Equals(IntPtr.Zero) Then
                LocalFree(pGuid)
                pGuid = IntPtr.Zero
            End If

        End Try

        Return alRecords

    End Function
    ''' <summary>
    ''' Returns the position of the first FieldInfo with the given ID, or -1 if none has it; every
    ''' element must be a FieldInfo.
    ''' </summary>
    Private Shared Function GetFieldIndex(ByRef alFields As ArrayList, ByVal iFieldID As Integer) As Integer

        Dim i As Integer
        Dim f As FieldInfo

        i = 0
        For Each f In alFields
            If f.iFieldID = iFieldID Then
                Return i
            End If
            i = i + 1
        Next

        Return -1

    End Function
    ''' <summary>
    ''' Returns the string of field &amp;H4001 from each record whose field &amp;H4003 has a nonzero
    ''' iValue; records that lack either field or have an empty string are left out.
    ''' </summary>
    Public Shared Function GetValidSysCategories() As ArrayList

        Dim alCats As New ArrayList
        Dim alDbData As ArrayList
        Dim alRecord As ArrayList
        Dim iEnabledIndex As Integer
        Dim iNameIndex As Integer
        Dim iEnabled As Integer
        Dim sName As String
        Dim fi As FieldInfo

        ' Read the categories database
        alDbData = ReadSysDatabase("\Categories Database")

        Try
            For Each alRecord In alDbData

                sName = ""
                iNameIndex = GetFieldIndex(alRecord, &H4001)
                If iNameIndex >= 0 Then
                    fi = alRecord(iNameIndex)
                    sName = fi.sValue
                End If

                iEnabled = 0
                iEnabledIndex = GetFieldIndex(alRecord, &H4003)
                If iEnabledIndex >= 0 Then
                    fi = alRecord(iEnabledIndex)
                    iEnabled = fi.iValue
                End If

                If iEnabled <> 0 And Len(sName) > 0 Then
                    alCats.Add(sName)
                End If

            Next

        Catch ex As Exception
            MsgBox("Error getting system categories: " & ex.Message)
        End Try

        GetValidSysCategories = alCats

    End Function

End Class
