Imports S9_Classe_Dados

''' <summary>
''' The documents the current employee may see (his own and those whose permissions list him) whose date to be
''' changed has passed (the expired documents notice), the oldest first.
''' </summary>
Public Class Classe_Aviso_Documentos_Vencidos
    Inherits Classe_Aviso_Lista(Of View_Documentos)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Hoje = Date.Today
        Dim Permitidos = Contexto_Pesquisa.Set(Of View_Documento_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Return Contexto_Pesquisa.Set(Of View_Documentos)().
            Where(Function(D) (D.Ordem_Funcionario = Usuario OrElse Permitidos.Contains(D.Ordem)) AndAlso D.Data_Alterar < Hoje).
            OrderBy(Function(D) D.Data_Alterar)
    End Function

End Class
