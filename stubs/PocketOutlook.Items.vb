' Stands in for the Pocket Outlook items the program reads and writes (InTheHand.PocketOutlook):
' Contact, Task and Appointment with the properties the program uses, their recurrence pattern
' and recipients, and the enumerations the program names. Text properties start as "", dates as
' Date.MinValue (the program's "no date"). Display stands for Outlook's own item form, which is
' not rebuilt: it shows nothing and keeps the item as if OK were pressed, i.e. it saves it.
Imports System.Xml

Namespace InTheHand.PocketOutlook

    Public Enum ItemType
        Contact
        Task
        Appointment
    End Enum

    Public Enum Importance
        Low = 0
        Normal = 1
        High = 2
    End Enum

    Public Enum Sensitivity
        Normal = 0
        [Private] = 1
    End Enum

    Public Enum RecurrenceType
        NoRecurrence = -1
        Daily = 0
        Weekly = 1
        Monthly = 2
        MonthNth = 3
        Yearly = 4
        YearNth = 5
    End Enum

    ''' <summary>What Contact, Task and Appointment share: OID, categories, notes, Save / Delete.</summary>
    Public MustInherit Class PimItem
        Implements IDisposable

        Private mOid As Integer
        Friend mPattern As RecurrencePattern
        Public Property Categories() As String = ""
        Public Property Body() As String = ""

        ''' <summary>0 until the first Save gives the item its unique OID.</summary>
        Public Property Oid() As Integer
            Get
                Return mOid
            End Get
            Friend Set(ByVal value As Integer)
                mOid = value
            End Set
        End Property

        Public Sub Save()
            If mOid = 0 Then
                mOid = OutlookApplication.NextOid
                OutlookApplication.NextOid += 1
                OutlookApplication.Store.Add(Me)
            End If
            OutlookApplication.WriteStore()
        End Sub

        Public Sub Delete()
            OutlookApplication.Store.Remove(Me)
            OutlookApplication.WriteStore()
        End Sub

        Public Sub Display()
            Save()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Friend Function Pattern() As RecurrencePattern
            If mPattern Is Nothing Then mPattern = New RecurrencePattern
            Return mPattern
        End Function

        ' The store file keeps every readable and writable property as an attribute.
        Friend Shared Function WriteProps(ByVal obj As Object, ByVal parent As XmlElement, ByVal name As String) As XmlElement
            Dim el As XmlElement = parent.OwnerDocument.CreateElement(name)
            For Each p As Reflection.PropertyInfo In obj.GetType().GetProperties()
                If Not (p.CanRead And p.CanWrite) OrElse p.GetSetMethod() Is Nothing Then Continue For
                Dim v As Object = p.GetValue(obj, Nothing)
                If TypeOf v Is Date Then
                    v = CDate(v).Ticks
                ElseIf TypeOf v Is TimeSpan Then
                    v = CType(v, TimeSpan).Ticks
                ElseIf TypeOf v Is [Enum] Then
                    v = CInt(v)
                End If
                el.SetAttribute(p.Name, Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))
            Next
            parent.AppendChild(el)
            Return el
        End Function

        Friend Shared Sub ReadProps(ByVal obj As Object, ByVal el As XmlElement)
            For Each a As XmlAttribute In el.Attributes
                Dim p As Reflection.PropertyInfo = obj.GetType().GetProperty(a.Name)
                If p.GetSetMethod() Is Nothing Then Continue For
                Dim t As Type = p.PropertyType
                If t Is GetType(Date) Then
                    p.SetValue(obj, New Date(CLng(a.Value)), Nothing)
                ElseIf t Is GetType(TimeSpan) Then
                    p.SetValue(obj, New TimeSpan(CLng(a.Value)), Nothing)
                ElseIf t.IsEnum Then
                    p.SetValue(obj, [Enum].ToObject(t, CInt(a.Value)), Nothing)
                Else
                    p.SetValue(obj, Convert.ChangeType(a.Value, t, Globalization.CultureInfo.InvariantCulture), Nothing)
                End If
            Next
        End Sub
    End Class

    Public Class Contact
        Inherits PimItem

        Public Property FirstName() As String = ""
        Public Property MiddleName() As String = ""
        Public Property LastName() As String = ""
        Public Property Title() As String = ""
        Public Property Suffix() As String = ""
        Public Property FileAs() As String = ""
        Public Property CompanyName() As String = ""
        Public Property Department() As String = ""
        Public Property JobTitle() As String = ""
        Public Property OfficeLocation() As String = ""
        Public Property AssistantName() As String = ""
        Public Property AssistantTelephoneNumber() As String = ""
        Public Property Spouse() As String = ""
        Public Property Children() As String = ""
        Public Property Birthday() As Date
        Public Property Anniversary() As Date
        Public Property Email1Address() As String = ""
        Public Property Email2Address() As String = ""
        Public Property Email3Address() As String = ""
        Public Property WebPage() As String = ""
        Public Property BusinessTelephoneNumber() As String = ""
        Public Property Business2TelephoneNumber() As String = ""
        Public Property BusinessFaxNumber() As String = ""
        Public Property HomeTelephoneNumber() As String = ""
        Public Property Home2TelephoneNumber() As String = ""
        Public Property HomeFaxNumber() As String = ""
        Public Property MobileTelephoneNumber() As String = ""
        Public Property CarTelephoneNumber() As String = ""
        Public Property PagerNumber() As String = ""
        Public Property RadioTelephoneNumber() As String = ""
        Public Property BusinessAddressStreet() As String = ""
        Public Property BusinessAddressCity() As String = ""
        Public Property BusinessAddressState() As String = ""
        Public Property BusinessAddressPostalCode() As String = ""
        Public Property BusinessAddressCountry() As String = ""
        Public Property HomeAddressStreet() As String = ""
        Public Property HomeAddressCity() As String = ""
        Public Property HomeAddressState() As String = ""
        Public Property HomeAddressPostalCode() As String = ""
        Public Property HomeAddressCountry() As String = ""
        Public Property OtherAddressStreet() As String = ""
        Public Property OtherAddressCity() As String = ""
        Public Property OtherAddressState() As String = ""
        Public Property OtherAddressPostalCode() As String = ""
        Public Property OtherAddressCountry() As String = ""
        Public Property YomiFirstName() As String = ""
        Public Property YomiLastName() As String = ""
        Public Property YomiCompanyName() As String = ""

        ''' <summary>The notes as zero-ended 8-bit text (see modUtils.StringToAsciiz); it sets Body.</summary>
        Public WriteOnly Property BodyInk() As Byte()
            Set(ByVal value As Byte())
                Dim s As New Text.StringBuilder
                For Each b As Byte In value
                    If b = 0 Then Exit For
                    s.Append(Chr(b))
                Next
                Body = s.ToString()
            End Set
        End Property
    End Class

    ''' <summary>What Task and Appointment share: their recurrence.</summary>
    Public MustInherit Class RecurringItem
        Inherits PimItem

        Public ReadOnly Property RecurrencePattern() As RecurrencePattern
            Get
                Return Pattern()
            End Get
        End Property

        Public ReadOnly Property IsRecurring() As Boolean
            Get
                Return mPattern IsNot Nothing AndAlso mPattern.RecurrenceType <> RecurrenceType.NoRecurrence
            End Get
        End Property
    End Class

    Public Class Task
        Inherits RecurringItem

        Private mComplete As Boolean
        Public Property Subject() As String = ""
        Public Property StartDate() As Date
        Public Property DueDate() As Date
        Public Property DateCompleted() As Date
        Public Property Importance() As Importance = Importance.Normal
        Public Property Sensitivity() As Sensitivity
        Public Property ReminderSet() As Boolean
        Public Property ReminderTime() As Date
        Public Property ReminderOptions() As Integer
        Public Property ReminderSoundFile() As String = ""
        Public Property TeamTask() As Boolean

        ''' <summary>Completing a task without a completion date dates it today.</summary>
        Public Property Complete() As Boolean
            Get
                Return mComplete
            End Get
            Set(ByVal value As Boolean)
                mComplete = value
                If value And DateCompleted = Date.MinValue Then DateCompleted = Date.Today
            End Set
        End Property
    End Class

    Public Class Appointment
        Inherits RecurringItem

        Public Property Subject() As String = ""
        Public Property Location() As String = ""
        Public Property Start() As Date
        Public Property [End]() As Date
        Public Property AllDayEvent() As Boolean
        Public Property BusyStatus() As Integer
        Public Property MeetingStatus() As Integer
        Public Property Sensitivity() As Sensitivity
        Public Property ReminderSet() As Boolean
        Public Property ReminderMinutesBeforeStart() As TimeSpan
        Public Property ReminderOptions() As Integer
        Public Property ReminderSoundFile() As String = ""
        Public ReadOnly Property Recipients() As New Recipients

        Public ReadOnly Property Duration() As TimeSpan
            Get
                Return [End] - Start
            End Get
        End Property
    End Class

    ''' <summary>An item recurs once its RecurrenceType is set to anything but NoRecurrence.</summary>
    Public Class RecurrencePattern
        Public Property RecurrenceType() As RecurrenceType = RecurrenceType.NoRecurrence
        Public Property Interval() As Integer
        Public Property DayOfMonth() As Integer
        Public Property DayOfWeekMask() As Integer
        Public Property Instance() As Integer
        Public Property MonthOfYear() As Integer
        Public Property NoEndDate() As Boolean
        Public Property Occurrences() As Integer
        Public Property PatternStartDate() As Date
        Public Property PatternEndDate() As Date
        Public Property StartTime() As Date
        Public Property EndTime() As Date

        Public ReadOnly Property Duration() As TimeSpan
            Get
                Return EndTime.TimeOfDay - StartTime.TimeOfDay
            End Get
        End Property
    End Class

    Public Class Recipient
        Public Property Name() As String = ""
        Public Property Address() As String = ""
    End Class

    Public Class Recipients
        Implements IEnumerable

        Private mList As New List(Of Recipient)

        Public ReadOnly Property Count() As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Function Add(ByVal name As String) As Recipient
            Dim r As New Recipient
            r.Name = name
            mList.Add(r)
            Return r
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

End Namespace
