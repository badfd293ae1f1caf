' Stand-in for GrapeCity.ActiveReports.Document.Section.PageOrientation (the ActiveReports reporting library): the
' orientation a printed page is laid out in, passed to the grids' Imprimir.
Public Enum PageOrientation
    [Default] = 0
    Portrait = 1
    Landscape = 2
End Enum
