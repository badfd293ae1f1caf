Imports S9_Classe_Dados

''' <summary>
''' The current employee's to-do items not concluded whose deadline is up to today (the to-do notice), by priority.
''' </summary>
Public Class Classe_Aviso_A_Fazer
    Inherits Classe_Aviso_Lista(Of A_Fazer)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Amanha = Date.Today.AddDays(1)
        Dim Permitidos = Contexto_Pesquisa.Set(Of View_A_Fazer_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Return Contexto_Pesquisa.Set(Of A_Fazer)().
            Where(Function(A) (A.Ordem_Funcionario = Usuario OrElse Permitidos.Contains(A.Ordem)) AndAlso Not A.Concluido AndAlso A.Terminar_Ate < Amanha).
            OrderBy(Function(A) A.Prioridade).ThenBy(Function(A) A.Terminar_Ate)
    End Function

    ''' <summary>Reads the page of the items (0: all of them) and returns them.</summary>
    Public Function Buscar_Itens(Pagina As Paginacao) As Task(Of Object)
        Return Task.Run(Function()
                            Qtde_Por_Pagina = 0
                            Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), Math.Max(Pagina.Pagina, 1), True, True)
                            Return CObj(Lista)
                        End Function)
    End Function

End Class
