' Stand-in for TXTextControl.StringStreamType (TX Text Control): the formats a TextControl loads from and saves to a
' string (codes as in StreamType).
Public Enum StringStreamType
    HTMLFormat = 4
    RichTextFormat = 8
    PlainText = 16
End Enum
