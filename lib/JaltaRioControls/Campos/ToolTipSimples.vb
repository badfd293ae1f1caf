''' <summary>
''' A plain tooltip holding only a text (the screens write it as the tooltip of a field, e.g.
''' "Campo Obrigatório.").
''' </summary>
Public Class ToolTipSimples
    Inherits ToolTip

End Class
