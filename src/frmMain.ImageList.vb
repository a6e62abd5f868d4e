' Declares the main form's image list field as part of its partial class.
Imports System.ComponentModel

Imports InTheHand.PocketOutlook

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets form methods handle its events through Handles clauses.
    ''' </summary>
    Public WithEvents ilImages As System.Windows.Forms.ImageList
#End Region

End Class
