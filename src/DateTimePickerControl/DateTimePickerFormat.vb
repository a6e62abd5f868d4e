' Names the two display formats, long and short, for a date-time picker.
Namespace DateTimePickerControl
Public Enum DateTimePickerFormat
    [Long] = 0
    [Short] = 1
End Enum
End Namespace
