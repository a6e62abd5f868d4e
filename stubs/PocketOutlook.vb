' Stands in for Pocket Outlook as the program reaches it (InTheHand.PocketOutlook): the session
' object with its Contacts, Tasks and Calendar folders, item lookup by OID and the item
' collections with their Restrict / Find filters. The device's own store is replaced by one XML
' file, \My Documents\pim.xml, read when OutlookApplication is created and rewritten on every
' Save and Delete, so OIDs kept in profiles.cdb still resolve after a restart.
Imports System.Xml
Imports System.Text.RegularExpressions

Namespace InTheHand.PocketOutlook

    Public Class OutlookApplication
        Implements IDisposable

        Friend Shared ReadOnly StorePath As String = "\My Documents\pim.xml".Replace("\"c, IO.Path.DirectorySeparatorChar)
        Friend Shared Store As New List(Of PimItem)
        Friend Shared NextOid As Integer = 1

        Public Sub New(ByVal owner As System.Windows.Forms.Form)
            Store = New List(Of PimItem)
            NextOid = 1
            If Not IO.File.Exists(StorePath) Then Exit Sub
            Dim doc As New XmlDocument
            doc.Load(StorePath)
            NextOid = CInt(doc.DocumentElement.GetAttribute("next"))
            For Each el As XmlElement In doc.DocumentElement.ChildNodes
                Dim item As PimItem = CType(Activator.CreateInstance(Type.GetType("InTheHand.PocketOutlook." & el.Name)), PimItem)
                item.Oid = CInt(el.GetAttribute("Oid"))
                PimItem.ReadProps(item, el)
                For Each child As XmlElement In el.ChildNodes
                    If child.Name = "Recipient" Then
                        PimItem.ReadProps(CType(item, Appointment).Recipients.Add(""), child)
                    Else
                        PimItem.ReadProps(item.Pattern(), child)
                    End If
                Next
                Store.Add(item)
            Next
        End Sub

        Friend Shared Sub WriteStore()
            Dim doc As New XmlDocument
            doc.AppendChild(doc.CreateElement("pim"))
            doc.DocumentElement.SetAttribute("next", CStr(NextOid))
            For Each item As PimItem In Store
                Dim el As XmlElement = PimItem.WriteProps(item, doc.DocumentElement, item.GetType().Name)
                el.SetAttribute("Oid", CStr(item.Oid))
                If TypeOf item Is Appointment Then
                    For Each r As Recipient In CType(item, Appointment).Recipients
                        PimItem.WriteProps(r, el, "Recipient")
                    Next
                End If
                If item.mPattern IsNot Nothing Then PimItem.WriteProps(item.mPattern, el, "RecurrencePattern")
            Next
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(StorePath))
            doc.Save(StorePath)
        End Sub

        Public ReadOnly Property Contacts() As Folder
            Get
                Return New Folder(GetType(Contact))
            End Get
        End Property

        Public ReadOnly Property Tasks() As Folder
            Get
                Return New Folder(GetType(Task))
            End Get
        End Property

        Public ReadOnly Property Calendar() As Folder
            Get
                Return New Folder(GetType(Appointment))
            End Get
        End Property

        Public Function CreateContact() As Contact
            Return New Contact
        End Function

        Public Function CreateTask() As Task
            Return New Task
        End Function

        Public Function CreateAppointment() As Appointment
            Return New Appointment
        End Function

        ''' <summary>The stored item with this OID; an unknown OID (or one of another kind) throws.</summary>
        Public Function GetItemFromOid(ByVal oid As Integer, ByVal kind As ItemType) As PimItem
            For Each item As PimItem In Store
                If item.Oid = oid And item.GetType().Name = kind.ToString() Then Return item
            Next
            Throw New ArgumentException("No item with OID " & oid)
        End Function

        ''' <summary>The distinct category names found on the stored items.</summary>
        Public ReadOnly Property Categories() As String()
            Get
                Dim names As New List(Of String)
                For Each item As PimItem In Store
                    For Each s As String In item.Categories.Split(","c)
                        s = s.Trim()
                        If s <> "" And Not names.Contains(s) Then names.Add(s)
                    Next
                Next
                Return names.ToArray()
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>One of the three folders; Items lists its stored items in OID order.</summary>
    Public Class Folder
        Private mKind As Type

        Friend Sub New(ByVal kind As Type)
            mKind = kind
        End Sub

        Public ReadOnly Property Items() As OutlookItemCollection
            Get
                Return New OutlookItemCollection(OutlookApplication.Store.FindAll(Function(i) i.GetType() Is mKind))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A fixed list of items, indexed from 0. Restrict and Find take filters of the form
    ''' [Property] = "value" or [Property] &lt;&gt; "value", joined with And / Or (And binds first).
    ''' Text compares ignore case; [Categories] = "x" holds when x is one of the item's categories.
    ''' </summary>
    Public Class OutlookItemCollection
        Implements IEnumerable, IDisposable

        Private mItems As List(Of PimItem)
        Private Shared ReadOnly Clause As New Regex("\G\s*\[(\w+)\]\s*(<>|=)\s*""(.*?)""\s*(?:(and|or)\s|$)", RegexOptions.IgnoreCase)

        Friend Sub New(ByVal items As List(Of PimItem))
            mItems = items
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As PimItem
            Get
                Return mItems(index)
            End Get
        End Property

        Public Function Restrict(ByVal filter As String) As OutlookItemCollection
            Return New OutlookItemCollection(mItems.FindAll(Function(i) Matches(i, filter)))
        End Function

        ''' <summary>The first item the filter matches, or Nothing.</summary>
        Public Function Find(ByVal filter As String) As PimItem
            Return mItems.Find(Function(i) Matches(i, filter))
        End Function

        Private Shared Function Matches(ByVal item As PimItem, ByVal filter As String) As Boolean
            Dim anyGroup As Boolean = False, group As Boolean = True, pos As Integer = 0
            Dim m As Match
            Do
                m = Clause.Match(filter, pos)
                If Not m.Success Then Throw New ArgumentException("Bad filter: " & filter)
                Dim value As String = CStr(item.GetType().GetProperty(m.Groups(1).Value).GetValue(item, Nothing))
                Dim hit As Boolean
                If m.Groups(1).Value = "Categories" Then
                    hit = Array.Exists(value.Split(","c), Function(c) String.Compare(c.Trim(), m.Groups(3).Value, True) = 0)
                Else
                    hit = String.Compare(value, m.Groups(3).Value, True) = 0
                End If
                If m.Groups(2).Value = "<>" Then hit = Not hit
                group = group And hit
                pos = m.Index + m.Length
                If m.Groups(4).Value.ToLower() <> "and" Then
                    anyGroup = anyGroup Or group
                    group = True
                End If
            Loop Until m.Groups(4).Value = ""
            Return anyGroup
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
