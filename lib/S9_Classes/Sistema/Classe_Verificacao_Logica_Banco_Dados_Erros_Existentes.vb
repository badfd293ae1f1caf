Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Errors of logic found in the database. Sequencias_Efetivadas_Sem_Financeiro: the movements (not deleted, of some
''' value) marked with their finance effected (Efetivado_Financeiro) whose accounts are not there (no financial order,
''' or no account under it: Financeiro_Contas.Ordem_Pai) and that have no settlement record either.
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

    ''' <summary>
    ''' The movements marked with their finance effected that have no accounts, by sequence (of the period given, when
    ''' given: Data_Final's whole day included).
    ''' </summary>
    Public Shared Function Listar_Sequencias_Efetivadas_Sem_Financeiro(Optional Data_Inicial As Date? = Nothing, Optional Data_Final As Date? = Nothing) As List(Of Sequencias_Efetivadas_Sem_Financeiro)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Sequencias_Efetivadas_Sem_Financeiro_De(Contexto.Set(Of Movimento)(), Contexto.Set(Of Financeiro_Contas)(),
                                                           Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)(), Data_Inicial, Data_Final).ToList()
        End Using
    End Function

    ''' <summary>
    ''' The query of Listar_Sequencias_Efetivadas_Sem_Financeiro. A movement settled with no account (all in cash leaves
    ''' Ordem_Financeiro 0) is not one of them: its settlement record (Registros, by Ordem_Movimento) is there.
    ''' </summary>
    Public Shared Function Sequencias_Efetivadas_Sem_Financeiro_De(Movimentos As IQueryable(Of Movimento), Contas As IQueryable(Of Financeiro_Contas),
                                                                   Registros As IQueryable(Of Financeiro_Formas_Recebimento_Pagamento_v2),
                                                                   Data_Inicial As Date?, Data_Final As Date?) As IQueryable(Of Sequencias_Efetivadas_Sem_Financeiro)
        If Data_Inicial.HasValue Then
            Dim Inicio = Data_Inicial.Value.Date
            Movimentos = Movimentos.Where(Function(M) M.Data >= Inicio)
        End If
        If Data_Final.HasValue Then
            Dim Fim = Data_Final.Value.Date.AddDays(1)
            Movimentos = Movimentos.Where(Function(M) M.Data < Fim)
        End If
        Return From M In Movimentos
               Where M.Efetivado_Financeiro AndAlso Not M.Apagado AndAlso M.Preco_Final_Somado <> 0 AndAlso
                     (M.Ordem_Financeiro = 0 OrElse Not Contas.Any(Function(C) C.Ordem_Pai = M.Ordem_Financeiro)) AndAlso
                     Not Registros.Any(Function(R) R.Ordem_Movimento = M.Ordem)
               Order By M.Sequencia
               Select New Sequencias_Efetivadas_Sem_Financeiro With {.Ordem = M.Ordem, .Sequencia = M.Sequencia, .Ordem_Filial = M.Ordem_Filial,
                                                                     .Data = M.Data, .Valor = M.Preco_Final_Somado}
    End Function

End Class
