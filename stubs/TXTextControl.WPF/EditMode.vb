' Stand-in for TXTextControl.EditMode (TX Text Control): what the user may do in a TextControl: edit, only read and
' select, or only read.
Public Enum EditMode
    Edit = 0
    ReadAndSelect = 1
    [ReadOnly] = 2
    ReadAndWrite = 3
End Enum
