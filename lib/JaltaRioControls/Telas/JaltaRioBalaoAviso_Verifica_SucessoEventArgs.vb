''' <summary>Asked by the notice balloon when it starts: Sucesso chooses the success or failure message.</summary>
Public Class JaltaRioBalaoAviso_Verifica_SucessoEventArgs
    Inherits EventArgs

    Public Property Sucesso As Boolean = True
    Public Property Cancelar_Animacoes As Boolean = False
    Public Property Objeto_foco As Object

End Class
