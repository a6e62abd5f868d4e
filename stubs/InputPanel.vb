' Stands in for Microsoft.WindowsCE.Forms.InputPanel, the Pocket PC soft keyboard (SIP). There is no
' soft keyboard here: Enabled only keeps the value set and raises EnabledChanged when it changes.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel

        Private bEnabled As Boolean

        Public Event EnabledChanged As EventHandler

        Public Property Enabled() As Boolean
            Get
                Return bEnabled
            End Get
            Set(ByVal value As Boolean)
                If value <> bEnabled Then
                    bEnabled = value
                    RaiseEvent EnabledChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

    End Class

End Namespace
