Imports S9_Ambiente

''' <summary>What the current employee may do with the e-mails of the SAT CF-e of a sale.</summary>
Public Class Classe_Movimento_SAT_Permissoes_Email
    Inherits Permissoes_Email

    Public Sub New()
        MyBase.New("SAT", CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
    End Sub

End Class
