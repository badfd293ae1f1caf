' Stand-in for FontAwesome.WPF.FontAwesomeIcon: the icons the screens show (ImageAwesome.Icon).
Public Enum FontAwesomeIcon
    None
    Print
    Email
End Enum
