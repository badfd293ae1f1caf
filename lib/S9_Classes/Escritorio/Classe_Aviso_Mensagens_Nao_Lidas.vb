Imports S9_Classe_Dados

''' <summary>The current employee's messages not read yet (the unread messages notice).</summary>
Public Class Classe_Aviso_Mensagens_Nao_Lidas
    Inherits Classe_Aviso_Lista(Of View_Mensagens_Funcionarios)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Return Contexto_Pesquisa.Set(Of View_Mensagens_Funcionarios)().Where(Function(M) M.Ordem_Funcionario = Usuario AndAlso Not M.Lida).OrderByDescending(Function(M) M.Ordem)
    End Function

End Class
