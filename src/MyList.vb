''' <summary>
''' An item of the combo and list boxes: the text shown (Name, also given by ToString) and the
''' number kept with it (ItemData).
''' </summary>
Public Class MyList

    Private sName As String
    Private lItemData As Integer

    Public Sub New(ByVal strName As String, ByVal lData As Integer)
        sName = strName
        lItemData = lData
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return sName
        End Get
    End Property

    Public ReadOnly Property ItemData() As Integer
        Get
            Return lItemData
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return sName
    End Function

End Class
