Imports System.Threading.Tasks
Imports S9_Classe_Dados

''' <summary>
''' What every note sending of the receipt without movement shares: the settings of its steps (those of the receipt,
''' kept per branch) and the sending under way, which holds the cost centre its cost sharing chose for the sale until
''' it is written into the sale's accounts (Migrar_Centro_de_Custo_Para_Array_API).
''' </summary>
Public Class Funcao_Geral

    Private Shared _Movimento As Classe_Movimento
    Private Shared _Ordem_Centro_Custo As Integer

    ''' <summary>The receipt's settings as stored now.</summary>
    Public Shared ReadOnly Property Configuracoes As Classe_Recebimento_Avulso.Configuracoes_Recebimento_Avulso
        Get
            Return New Classe_Recebimento_Avulso.Configuracoes_Recebimento_Avulso()
        End Get
    End Property

    ''' <summary>Starts a note sending: no cost centre is chosen yet.</summary>
    Public Shared Sub Inicia_Processo_Envio_Nota()
        _Movimento = Nothing
        _Ordem_Centro_Custo = 0
    End Sub

    ''' <summary>The cost sharing chose the cost centre of the sale's accounts (0: none).</summary>
    Friend Shared Sub Escolheu_Centro_Custo(Movimento As Classe_Movimento, Ordem_Centro_Custo As Integer)
        _Movimento = Movimento
        _Ordem_Centro_Custo = Ordem_Centro_Custo
    End Sub

    ''' <summary>
    ''' Writes the cost centre chosen into the accounts of the sale (those of its financial order); Encerrar (leaving
    ''' the sending) forgets the choice afterwards. Nothing is written when none was chosen or the sale has no accounts.
    ''' </summary>
    Public Shared Function Migrar_Centro_de_Custo_Para_Array_API(Optional Encerrar As Boolean = True) As Task
        Dim Movimento = _Movimento, Centro_Custo = _Ordem_Centro_Custo
        If Encerrar Then Inicia_Processo_Envio_Nota()
        If Movimento Is Nothing OrElse Centro_Custo = 0 OrElse Movimento.Linha Is Nothing OrElse Movimento.Linha.Ordem_Financeiro = 0 Then Return Task.CompletedTask
        Dim Ordem_Financeiro = Movimento.Linha.Ordem_Financeiro
        Return Task.Run(Sub()
                            Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                                For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Pai = Ordem_Financeiro).ToList()
                                    Conta.Ordem_Centro_Custo = Centro_Custo
                                Next
                                Contexto.SaveChanges()
                            End Using
                        End Sub)
    End Function

End Class
