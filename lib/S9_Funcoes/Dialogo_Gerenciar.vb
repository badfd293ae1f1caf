''' <summary>Fixed texts of the dialogs and help balloons.</summary>
Public Class Dialogo_Gerenciar
    ''' <summary>Title of the help about weighed fruit and vegetables on the sales screen.</summary>
    Public Shared ReadOnly Property Titulo_Ajuda_HORTI As String = "Hortifrúti: produtos pesados na balança"
End Class
