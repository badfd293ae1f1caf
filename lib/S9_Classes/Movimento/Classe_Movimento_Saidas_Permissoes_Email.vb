''' <summary>
''' What the employee may do with the e-mails of the sale screens (Permissoes_Email of the screen "Saidas").
''' </summary>
Public Class Classe_Movimento_Saidas_Permissoes_Email
    Inherits Permissoes_Email

    Public Sub New()
        MyBase.New("Saidas", If(S9_Ambiente.Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem)))
    End Sub

End Class
