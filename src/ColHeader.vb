''' <summary>
''' A list view column that remembers its sort direction (ascending, flipped by
''' modUtils.SortListOnColumn) and how its text sorts (eDataType: text 1, number 2, date 4).
''' </summary>
Public Class ColHeader

    Inherits ColumnHeader

    Public Enum eDataType
        iString = 1
        iInteger = 2
        iDate = 4
    End Enum

    Public ascending As Boolean
    ' Integer, so the bare numbers 1, 2 and 4 are accepted under Option Strict On as well.
    Public dataType As Integer

    Public Sub New(ByVal sText As String, ByVal iWidth As Integer, ByVal align As HorizontalAlignment, ByVal bAscending As Boolean, ByVal iDataType As Integer)
        Me.Text = sText
        Me.Width = iWidth
        Me.TextAlign = align
        ascending = bAscending
        dataType = iDataType
    End Sub

End Class

''' <summary>
''' Holds a list view item with the index of the column it is sorted on, for SortComparer.
''' </summary>
Public Class SortWrapper

    Public sortItem As ListViewItem
    Public sortColumn As Integer

    Public Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
        sortItem = Item
        sortColumn = iColumn
    End Sub

    ''' <summary>
    ''' Compares two SortWrapper items by the column's text as text, number or date, in the
    ''' column's direction.
    ''' </summary>
    Public Class SortComparer
        Implements IComparer

        Private oColumn As ColHeader

        Public Sub New(ByVal column As ColHeader)
            oColumn = column
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim sX As String = CType(x, SortWrapper).sortItem.SubItems(CType(x, SortWrapper).sortColumn).Text
            Dim sY As String = CType(y, SortWrapper).sortItem.SubItems(CType(y, SortWrapper).sortColumn).Text
            Dim iRes As Integer

            Select Case oColumn.dataType
                Case ColHeader.eDataType.iInteger
                    iRes = Val(sX).CompareTo(Val(sY))
                Case ColHeader.eDataType.iDate
                    ' Text that is not a date sorts before every date.
                    iRes = CDate(IIf(IsDate(sX), sX, Date.MinValue)).CompareTo(CDate(IIf(IsDate(sY), sY, Date.MinValue)))
                Case Else
                    iRes = String.Compare(sX, sY, True)
            End Select

            If Not oColumn.ascending Then iRes = -iRes
            Compare = iRes
        End Function

    End Class

End Class
