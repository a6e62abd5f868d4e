' Holds the program's shared state and constants: the Pocket Outlook application reference, icon
' positions in the image list, tree image choices, importance levels, default folders and edit
' colours. Main is the entry point; it runs the splash form and shows any escaping exception in a
' message box. The two importance helpers turn a level of 0 to 2 into an icon position or a label.
Imports InTheHand.PocketOutlook
Module modGlobals
    ' object references
    Public pOLA As OutlookApplication = Nothing

    ' string constants
    Public Const csAppTitle As String = "Smarty"

    ' icon array element positions
    Public Const ciIconTypeCompany = 0
    Public Const ciIconTypePersonal = 1
    Public Const ciIconTypeDepartment = 2
    Public Const ciIconTypePerson = 3
    Public Const ciIconTypeMyprofiles = 4
    ''' <summary>
    ''' These three positions must stay consecutive and in low-normal-high order, because
    ''' GetImportanceIcon adds the importance level to ciIconImpLow.
    ''' </summary>
    Public Const ciIconImpLow = 5
    Public Const ciIconImpNormal = 6
    Public Const ciIconImpHigh = 7
    Public Const ciIconNoteMemo = 8
    Public Const ciIconNoteFile = 9
    Public Const ciIconCallOpen = 10
    Public Const ciIconCallClosed = 11
    Public Const ciIconAppointOff = 12
    Public Const ciIconAppointOn = 13
    Public Const ciIconFileDir = 14
    Public Const ciIconFileFile = 15
    Public Const ciIconTaskOff = 16
    Public Const ciIconTaskOn = 17
    Public Const ciIconAppointAllday = 18
    Public Const ciIconAppointRecurring = 19
    Public Const ciIconAppointPrivate = 20
    Public Const ciIconMailInbox = 21
    Public Const ciIconMailDraft = 22
    Public Const ciIconMailOutbox = 23
    Public Const ciIconTypePersGroup = 24
    Public Const ciIconTypeCategory = 25

    ' tree node images: TIMG_CATEGORY_OPEN is a personal group node; no node shows TIMG_COMPANY_OPEN
    Public Enum eTreeImg
        TIMG_COMPANY = ciIconTypeCompany
        TIMG_COMPANY_OPEN = ciIconTypePersonal
        TIMG_DEPARTMENT = ciIconTypeDepartment
        TIMG_CONTACT = ciIconTypePerson
        TIMG_CATEGORY_OPEN = ciIconTypePersGroup
        TIMG_CATEGORY = ciIconTypeCategory
    End Enum

    ' importance/priority constants
    Public Const ciImpHigh = 2
    Public Const ciImpNormal = 1
    Public Const ciImpLow = 0

    ' TreeView node data tags
    Public Const ciPersonFlag = 1
    Public Const ciCompanyFlag = 2

    ' Common variables
    Public sErrMsg As String = ""
    Public sCurTemplate As String = ""
    Public lSelItemOID As Integer
    Public bSelItemCompany As Boolean
    Public bSelItemNew, bSelItemDelete As Boolean
    Public bMessageStoreFound As Boolean

    ' Image list
    Public lhIcons As ImageList = Nothing

    ' Default directories
    Public sCurDirectory As String = "\My Documents"
    ''' <summary>
    ''' Sits inside the default sCurDirectory path.
    ''' </summary>
    Public sWorkDirectory As String = "\My Documents\SolviRa"
    Public sCurCategory As String = ""

    ' some objects colors
    Public clrEditable As Color = Color.AliceBlue
    Public clrEditable2 As Color = Color.Cornsilk
    Public clrEditable3 As Color = Color.GhostWhite
    Public clrEditable4 As Color = Color.Azure

    'Common variables
    Public iChosenID As Integer = 0
    Public sChosenText As String = ""

    ' URL link flags
    Public Const ciUrlLinkFlag = 1

Public Sub Main()
        Try
            ' Application.Run returns only when the splash form's message loop ends.
            Application.Run(New frmSplash)
        Catch ex As Exception
            MsgBox("Error running Smarty: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the level to ciIconImpLow: level 2 gives 2 + 5 = 7 (ciIconImpHigh). Any out-of-range
    ''' level, such as 5 or -1, falls back to the normal icon (6). With no declared return type, the
    ''' result comes back as Object.
    ''' </summary>
    Public Function GetImportanceIcon(ByVal iImp As Integer)
        If iImp >= ciImpLow And iImp <= ciImpHigh Then
            Return iImp + ciIconImpLow
        Else
            Return ciIconImpNormal
        End If
    End Function

    ''' <summary>
    ''' Out-of-range levels give an empty label rather than "Normal".
    ''' </summary>
    Public Function GetImportanceText(ByVal iImp As Integer)
        Select Case iImp
            Case ciImpLow
                Return "Low"
            Case ciImpNormal
                Return "Normal"
            Case ciImpHigh
                Return "High"
            Case Else
                Return ""
        End Select
    End Function

End Module
