Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Errors of logic found in the database. Sequencias_Efetivadas_Sem_Financeiro: the movements (not deleted, of some
''' value) marked with their finance effected (Efetivado_Financeiro) whose accounts are not there (no financial order,
''' or no account under it: Financeiro_Contas.Ordem_Pai).
''' </summary>
Public Class Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes

    ''' <summary>A movement marked with its finance effected that has no accounts.</summary>
    Public Class Sequencias_Efetivadas_Sem_Financeiro
        Public Property Ordem As Integer
        Public Property Sequencia As Integer
        Public Property Ordem_Filial As Integer
        Public Property Data As Date?
        Public Property Valor As Decimal

        Public Overrides Function ToString() As String
            Return "Sequência " & Sequencia & If(Data.HasValue, " de " & Data.Value.ToString("dd/MM/yyyy"), "") & " - Filial " & Ordem_Filial & " - " & Valor.ToString("N2")
        End Function
    End Class

    ''' <summary>The movements marked with their finance effected that have no accounts, by sequence.</summary>
    Public Shared Function Listar_Sequencias_Efetivadas_Sem_Financeiro() As List(Of Sequencias_Efetivadas_Sem_Financeiro)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            Return (From M In Contexto.Set(Of Movimento)()
                    Where M.Efetivado_Financeiro AndAlso Not M.Apagado AndAlso M.Preco_Final_Somado <> 0 AndAlso
                          (M.Ordem_Financeiro = 0 OrElse Not Contas.Any(Function(C) C.Ordem_Pai = M.Ordem_Financeiro))
                    Order By M.Sequencia
                    Select New Sequencias_Efetivadas_Sem_Financeiro With {.Ordem = M.Ordem, .Sequencia = M.Sequencia, .Ordem_Filial = M.Ordem_Filial,
                                                                          .Data = M.Data, .Valor = M.Preco_Final_Somado}).ToList()
        End Using
    End Function

End Class
