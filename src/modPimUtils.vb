' Turns Pocket Outlook contacts, appointments and tasks into display text, icon numbers and
' duration strings. Each function reads only the item passed in and builds its result step by
' step, falling back to a generic label when the subject or name is empty. The icon functions pick
' one of the ci icon constants by a fixed precedence. Several functions pass a date to
' modUtils.IsDateOk before formatting or comparing it, and a rejected date drops that part of the
' output.
Option Strict On
Option Explicit On 

Module modPimUtils
    ''' <summary>
    ''' Joins the first and last name with a space, or uses whichever one is present, and adds Title
    ''' in front only when a name part exists. For example, First "F", Last "" and Title "Dr" give
    ''' "Dr F". When both names are empty, FileAs is returned unchanged.
    ''' </summary>
    Public Function GetContactName(ByRef pItem As InTheHand.PocketOutlook.Contact) As String
        Dim sResult As String
        If pItem.FirstName <> "" Or pItem.LastName <> "" Then
            If Len(pItem.FirstName) = 0 Then
                sResult = pItem.LastName
            ElseIf Len(pItem.LastName) = 0 Then
                sResult = pItem.FirstName
            Else
                sResult = pItem.FirstName + " " + pItem.LastName
            End If
            If pItem.Title <> "" Then
                sResult = pItem.Title + " " + sResult
            End If
        Else
            sResult = pItem.FileAs
        End If
        GetContactName = sResult
    End Function
    Public Function GetAppointName(ByRef pItem As InTheHand.PocketOutlook.Appointment) As String
        ' sResult starts as Nothing, which VB treats as equal to "", so the checks below see an
        ' unset result as empty.
        Dim sResult As String
        If pItem.Subject <> "" Then sResult = pItem.Subject
        ' With a location but no subject, the text starts with "Appointment", so a location alone
        ' still names the item.
        If pItem.Location <> "" Then
            If sResult <> "" Then
                sResult = sResult + " "
            Else
                sResult = "Appointment "
            End If
            sResult = sResult & " at " & pItem.Location
        End If
        ' The start time becomes the label only when there is neither a subject nor a location.
        If sResult = "" Then
            sResult = "Appointment - " + FormatDateTime(pItem.Start, DateFormat.GeneralDate)
        End If
        GetAppointName = sResult
    End Function
    ''' <summary>
    ''' Builds the same subject and location text as GetAppointName but falls back to plain
    ''' "Appointment". It then always adds either the all-day marker or the start and end times,
    ''' followed by the recurrence and private markers.
    ''' </summary>
    Public Function GetAppointDesc(ByRef pItem As InTheHand.PocketOutlook.Appointment) As String
        Dim sResult As String
        If pItem.Subject <> "" Then sResult = pItem.Subject
        If pItem.Location <> "" Then
            If sResult <> "" Then
                sResult = sResult + " "
            Else
                sResult = "Appointment "
            End If
            sResult = sResult & " at " & pItem.Location
        End If
        If sResult = "" Then sResult = "Appointment"
        If pItem.AllDayEvent Then
            sResult = sResult & " - All Day!"
        Else
            sResult = sResult & " - from " + FormatDateTime(pItem.Start, DateFormat.GeneralDate) + " till " + FormatDateTime(pItem.End, DateFormat.GeneralDate)
        End If
        If pItem.IsRecurring Then sResult = sResult & ", Requrring"
        If pItem.Sensitivity = InTheHand.PocketOutlook.Sensitivity.Private Then sResult = sResult & ", Private"
        GetAppointDesc = sResult
    End Function
    Public Function GetAppointIcon(ByRef pItem As InTheHand.PocketOutlook.Appointment) As Integer
        Dim iResult As Integer
        ' An end date that has passed or is not accepted gives the off icon. Otherwise all-day
        ' wins over recurring, recurring wins over private, and the default is the on icon.
        If modUtils.IsDateOk(pItem.End) And pItem.End > Now Then
            iResult = ciIconAppointOn
            If pItem.AllDayEvent Then
                iResult = ciIconAppointAllday
            ElseIf pItem.IsRecurring Then
                iResult = ciIconAppointRecurring
            ElseIf pItem.Sensitivity = InTheHand.PocketOutlook.Sensitivity.Private Then
                iResult = ciIconAppointPrivate
            End If
        Else
            iResult = ciIconAppointOff
        End If
        GetAppointIcon = iResult
    End Function
    ''' <summary>
    ''' Picks the unit from the difference in minutes: 1440 or more reports days, 180 or more
    ''' reports hours, and anything shorter reports minutes. For example, 150 minutes gives "150
    ''' minutes" and 240 gives "4 hours". Returns "" when either date is rejected.
    ''' </summary>
    Public Function GetAppointDiff(ByRef pItem As InTheHand.PocketOutlook.Appointment) As String
        Dim sResult As String = ""
        Dim iTmp As Integer
        With pItem
            If modUtils.IsDateOk(.Start) And modUtils.IsDateOk(.End) Then
                iTmp = CInt(DateDiff(DateInterval.Minute, .Start, .End))
                If iTmp >= 1440 Then            ' days
                    iTmp = CInt(DateDiff(DateInterval.Day, .Start, .End))
                    sResult = iTmp & " days"
                ElseIf iTmp >= (3 * 60) Then    ' hours
                    iTmp = CInt(DateDiff(DateInterval.Hour, .Start, .End))
                    sResult = iTmp & " hours"
                Else
                    sResult = iTmp & " minutes"
                End If
            End If
        End With
        GetAppointDiff = sResult
    End Function

    ''' <summary>
    ''' Without a subject, falls back to "Task" plus the start date, or to bare "Task" when the
    ''' start date is rejected.
    ''' </summary>
    Public Function GetTaskName(ByRef pItem As InTheHand.PocketOutlook.Task) As String
        Dim sResult As String
        If pItem.Subject <> "" Then sResult = pItem.Subject
        If sResult = "" Then
            If Not modUtils.IsDateOk(pItem.StartDate) Then
                sResult = "Task"
            Else
                sResult = "Task - " + FormatDateTime(pItem.StartDate, DateFormat.GeneralDate)
            End If
        End If
        GetTaskName = sResult
    End Function
    ''' <summary>
    ''' The start and due dates use the short date format and are each added only if accepted. A
    ''' priority label is always added, with Normal for anything that is not High or Low.
    ''' </summary>
    Public Function GetTaskDesc(ByRef pItem As InTheHand.PocketOutlook.Task) As String
        Dim sResult As String
        If pItem.Subject <> "" Then sResult = pItem.Subject
        If sResult = "" Then sResult = "Task"
        If modUtils.IsDateOk(pItem.StartDate) Then
            sResult = sResult + " - from " + FormatDateTime(pItem.StartDate, DateFormat.ShortDate)
        End If
        If modUtils.IsDateOk(pItem.DueDate) Then
            sResult = sResult + " till " + FormatDateTime(pItem.DueDate, DateFormat.ShortDate)
        End If
        If pItem.IsRecurring Then sResult = sResult & ", Requrring"
        If pItem.Sensitivity = InTheHand.PocketOutlook.Sensitivity.Private Then sResult = sResult & ", Private"
        If pItem.Importance = InTheHand.PocketOutlook.Importance.High Then
            sResult = sResult & ", High Priority"
        ElseIf pItem.Importance = InTheHand.PocketOutlook.Importance.Low Then
            sResult = sResult & ", Low Priority"
        Else
            sResult = sResult & ", Normal Priority"
        End If
        If pItem.Complete Then
            sResult = sResult & " - Completed"
            If modUtils.IsDateOk(pItem.DateCompleted) Then sResult = sResult + " on " + FormatDateTime(pItem.DateCompleted, DateFormat.ShortDate)
        End If
        GetTaskDesc = sResult
    End Function
    Public Function GetTaskIcon(ByRef pItem As InTheHand.PocketOutlook.Task) As Integer
        Dim iResult As Integer
        ' Precedence is completed first, then high importance, then low importance, then private.
        ' The private case reuses the appointment private icon.
        If pItem.Complete Then
            iResult = ciIconTaskOff
        ElseIf pItem.Importance = InTheHand.PocketOutlook.Importance.High Then
            iResult = ciIconImpHigh
        ElseIf pItem.Importance = InTheHand.PocketOutlook.Importance.Low Then
            iResult = ciIconImpLow
        ElseIf pItem.Sensitivity = InTheHand.PocketOutlook.Sensitivity.Private Then
            iResult = ciIconAppointPrivate
        Else
            iResult = ciIconTaskOn
        End If
        GetTaskIcon = iResult
    End Function
    Public Function GetTaskDiff(ByRef pItem As InTheHand.PocketOutlook.Task) As String
        Dim sResult As String = ""
        Dim iTmp As Integer
        With pItem
            If modUtils.IsDateOk(.StartDate) And modUtils.IsDateOk(.DueDate) Then
                ' Counts days inclusively, so equal start and due dates give 1 and a due date two
                ' days later gives 3. A due date before the start gives 0 or less, which leaves
                ' the result empty.
                iTmp = CInt(DateDiff(DateInterval.Day, .StartDate, .DueDate) + 1)
                If iTmp > 0 Then sResult = iTmp & " days"
            End If
        End With
        GetTaskDiff = sResult
    End Function
End Module
