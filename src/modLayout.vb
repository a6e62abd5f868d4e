''' <summary>
''' Decides whether a control may be stretched during layout: multiline text boxes only when
''' bVertDirection is True, tree views, list views, tab controls, panels and data grids in either
''' direction, and every other control type never.
''' </summary>
Module modLayout

    Public Function IsControlResizable(ByRef comp As Control, ByVal bVertDirection As Boolean) As Boolean
        Dim bRet As Boolean = False
        If TypeOf comp Is TextBox Then
            Dim txt As TextBox = CType(comp, TextBox)
            If txt.Multiline And bVertDirection Then bRet = True
        ElseIf TypeOf comp Is TreeView Then
            bRet = True
        ElseIf TypeOf comp Is ListView Then
            bRet = True
        ElseIf TypeOf comp Is TabControl Then
            bRet = True
        ElseIf TypeOf comp Is Panel Then
            bRet = True
        ElseIf TypeOf comp Is DataGrid Then
            bRet = True
        End If
        Return bRet
    End Function

    Public Sub ResizeFormToFitScreen(ByRef frm As Form)

    End Sub
End Module
