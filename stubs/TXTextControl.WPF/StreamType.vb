' Stand-in for TXTextControl.StreamType (TX Text Control): the formats a TextControl loads from a file or a string.
' The numbers are the codes of the formats, the same in StreamType, BinaryStreamType and StringStreamType, and the ones
' stored documents carry in their Tipo_Stream.
Public Enum StreamType
    InternalFormat = 1
    HTMLFormat = 4
    RichTextFormat = 8
    PlainText = 16
    MSWord = 64
    AdobePDF = 512
    WordprocessingML = 4096
End Enum
