' Tracks background jobs by integer id with two byte arrays: a run counter and a stop-request flag
' for each id. BegProcess refuses a second start while the counter is non-zero and EndProcess
' lowers it again, so callers pair the two. RequestProcessesStop marks every running id,
' ShouldProcessStop lets a job read that mark, and the mark is cleared once the job's counter
' returns to zero. IsTVExp separately checks how old a directory is.
Option Strict On
Option Explicit On 

Module modProc

    Public Const ciProcTreeProfile As Integer = 1
    Public Const ciProcDateAppointsList As Integer = 2
    Public Const ciProcDateTasksList As Integer = 3
    Public Const ciProcDetailsList As Integer = 4
    Public Const ciProcProfileList As Integer = 5
    Public Const ciProcTemplateDetails As Integer = 6

    Public Const ciProcAppointsList As Integer = 7
    Public Const ciProcTasksList As Integer = 8
    Public Const ciProcNotesList As Integer = 9
    Public Const ciProcCallsList As Integer = 10

    Public Const ciProcContactsList As Integer = 11
    Public Const ciProcEmployeesList As Integer = 12
    Public Const ciProcDocsList As Integer = 13
    Public Const ciProcMailsList As Integer = 14
    Public Const ciProcOptionsList As Integer = 15
    Public Const ciProcSearchList As Integer = 16

    ''' <summary>
    ''' The arrays are declared with this upper bound, so ids 1 through 16 index directly; the loops
    ''' below skip index 0.
    ''' </summary>
    Private Const ciNumProc As Integer = 16
    Private Const ciIsTV As Integer = 0 'index of IsTV Mode

    Private btProc(ciNumProc) As Byte
    Private btStop(ciNumProc) As Byte

    ''' <summary>
    ''' Increments instead of setting, so nested starts are counted; BegProcess calls it only when
    ''' the counter is zero.
    ''' </summary>
    Public Sub SetProcessFlag(ByVal iProcID As Integer)
        btProc(iProcID) += CByte(1)
    End Sub
    Public Sub ClearProcessFlag(ByVal iProcID As Integer)
        ' Never goes below zero. Once the count reaches zero, any pending stop request is dropped,
        ' so a stop does not carry over into the next run.
        If (btProc(iProcID) > 0) Then btProc(iProcID) -= CByte(1)
        If (btProc(iProcID) = 0 And btStop(iProcID) <> 0) Then btStop(iProcID) = 0
    End Sub
    Public Function IsProcessRunning(ByVal iProcID As Integer) As Boolean
        If (btProc(iProcID) > 0) Then
            IsProcessRunning = True
        Else
            IsProcessRunning = False
        End If
    End Function

    Public Sub SetProcessStop(ByVal iProcID As Integer)
        btStop(iProcID) = 1
    End Sub
    Public Sub ClearProcessStop(ByVal iProcID As Integer)
        btStop(iProcID) = 0
    End Sub
    Public Function ShouldProcessStop(ByVal iProcID As Integer) As Boolean
        If (btStop(iProcID) > 0) Then
            ShouldProcessStop = True
        Else
            ShouldProcessStop = False
        End If
    End Function

    ''' <summary>
    ''' Returns False without changing any state if the id is already running. A True result must be
    ''' matched by EndProcess, or the id stays blocked.
    ''' </summary>
    Public Function BegProcess(ByVal iProcID As Integer) As Boolean
        If (IsProcessRunning(iProcID)) Then
            BegProcess = False
        Else
            SetProcessFlag(iProcID)
            BegProcess = True
        End If
    End Function
    Public Sub EndProcess(ByVal iProcID As Integer)
        ClearProcessFlag(iProcID)
    End Sub

    Public Function IsTVMode() As Boolean
        Dim bTVMode As Boolean = False
        IsTVMode = bTVMode
    End Function
    ''' <summary>
    ''' Returns True when the directory exists and was created in an earlier calendar month, because
    ''' DateDiff counts month boundaries. For example, created on the 31st and checked on the 1st of
    ''' the next month gives 1. Any exception is written to the console and the result stays False.
    ''' </summary>
    Public Function IsTVExp(ByVal sCdbPath As String) As Boolean
        Dim bTVMode As Boolean = False
        Try
            If IO.Directory.Exists(sCdbPath) Then
                Dim dInfo As New IO.DirectoryInfo(sCdbPath)
                If DateDiff(DateInterval.Month, dInfo.CreationTime, Now) > 0 Then
                    bTVMode = True
                End If
                dInfo = Nothing
            End If
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        IsTVExp = bTVMode
    End Function

    ''' <summary>
    ''' Decrements each counter by at most one and clears every stop request.
    ''' </summary>
    Public Sub InitProcesses()
        Dim iProcID As Integer
        For iProcID = 1 To ciNumProc
            ClearProcessFlag(iProcID)
            ClearProcessStop(iProcID)
        Next iProcID
    End Sub
    ''' <summary>
    ''' Returns whether any id was running. It only sets the stop flags and does not wait for jobs
    ''' to finish.
    ''' </summary>
    Public Function RequestProcessesStop() As Boolean
        Dim bResult As Boolean = False
        Dim iProcID As Integer
        For iProcID = 1 To ciNumProc
            If IsProcessRunning(iProcID) Then
                SetProcessStop(iProcID)
                bResult = True
            End If
        Next iProcID
        RequestProcessesStop = bResult
    End Function

    Public Function TermProcesses() As Boolean
        TermProcesses = RequestProcessesStop()
    End Function


End Module
