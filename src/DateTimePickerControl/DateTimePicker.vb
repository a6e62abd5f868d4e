' Stands in for the date picker control the forms place over a label or text box: a Windows Forms
' DateTimePicker whose Format is the program's own DateTimePickerFormat, raising Click when the user picks a date.
Namespace DateTimePickerControl
Public Class DateTimePicker
    Inherits System.Windows.Forms.DateTimePicker

    ' True while the code sets Value, so only a date picked by the user raises Click.
    Private m_bSetting As Boolean = False

    Public Shadows Event Click As EventHandler

    Public Shadows Property Format() As DateTimePickerFormat
        Get
            If MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Long Then Return DateTimePickerFormat.Long
            Return DateTimePickerFormat.Short
        End Get
        Set(ByVal value As DateTimePickerFormat)
            If value = DateTimePickerFormat.Long Then
                MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Long
            Else
                MyBase.Format = System.Windows.Forms.DateTimePickerFormat.Short
            End If
        End Set
    End Property

    Public Shadows Property Value() As Date
        Get
            Return MyBase.Value
        End Get
        Set(ByVal value As Date)
            m_bSetting = True
            Try
                MyBase.Value = value
            Finally
                m_bSetting = False
            End Try
        End Set
    End Property

    Protected Overrides Sub OnValueChanged(ByVal e As EventArgs)
        MyBase.OnValueChanged(e)
        If Not m_bSetting Then RaiseEvent Click(Me, e)
    End Sub
End Class
End Namespace
