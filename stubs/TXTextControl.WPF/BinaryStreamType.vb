' Stand-in for TXTextControl.BinaryStreamType (TX Text Control): the formats a TextControl loads from and saves to a
' byte array (codes as in StreamType).
Public Enum BinaryStreamType
    InternalFormat = 1
    RichTextFormat = 8
    MSWord = 64
    AdobePDF = 512
    WordprocessingML = 4096
End Enum
