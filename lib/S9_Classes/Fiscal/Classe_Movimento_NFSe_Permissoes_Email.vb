Imports S9_Ambiente

''' <summary>What the current employee may do with the e-mails of the NFS-e (service invoice) of a movement.</summary>
Public Class Classe_Movimento_NFSe_Permissoes_Email
    Inherits Permissoes_Email

    Public Sub New()
        MyBase.New("NFSe", CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
    End Sub

End Class
