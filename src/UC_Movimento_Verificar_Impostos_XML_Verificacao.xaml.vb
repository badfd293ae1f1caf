''' <summary>
''' Declares a user control that adds no members to its UserControl base.
''' </summary>
Public Class UC_Movimento_Verificar_Impostos_XML_Verificacao
    Inherits Windows.Controls.UserControl

End Class
