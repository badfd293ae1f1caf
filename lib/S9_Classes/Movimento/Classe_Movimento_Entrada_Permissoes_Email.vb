''' <summary>
''' What the employee may do with the e-mails of the purchase (entry) screen (Permissoes_Email of the screen "Entradas").
''' </summary>
Public Class Classe_Movimento_Entrada_Permissoes_Email
    Inherits Permissoes_Email

    Public Sub New()
        MyBase.New("Entradas", If(S9_Ambiente.Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

End Class
