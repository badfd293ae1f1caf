Imports System.Collections.ObjectModel
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The movements marked with their finance effected that have no accounts (screen
''' Tela_Exibir_Sequencias_Efetivadas_Sem_Financeiro): their mark is taken off, so each may have its finance effected
''' again from its screen, and their sequences may be copied to the clipboard.
''' </summary>
Public Class Classe_Exibir_Sequencias_Efetivadas_Sem_Financeiro

    Public ReadOnly Property Lista As ObservableCollection(Of Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Sequencias_Efetivadas_Sem_Financeiro)

    Public Sub New(Itens As IEnumerable(Of Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Sequencias_Efetivadas_Sem_Financeiro))
        Lista = New ObservableCollection(Of Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Sequencias_Efetivadas_Sem_Financeiro)(If(Itens, Enumerable.Empty(Of Classe_Verificacao_Logica_Banco_Dados_Erros_Existentes.Sequencias_Efetivadas_Sem_Financeiro)()))
    End Sub

    ''' <summary>Takes the finance-effected mark off the movements of the list and their search rows (View_Movimento_Pesquisa, which the searches and the cashier's list read).</summary>
    Public Sub Desmarcar_Efetivado_Financeiro_Lista_Sequencias()
        If Lista.Count = 0 Then Exit Sub
        Dim Ordens = Lista.Select(Function(S) S.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Linha_Movimento In Contexto.Set(Of Movimento)().Where(Function(M) Ordens.Contains(M.Ordem)).ToList()
                Linha_Movimento.Efetivado_Financeiro = False
            Next
            For Each Pesquisa In Contexto.Set(Of View_Movimento_Pesquisa)().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
                Pesquisa.Financeiro_Efetivado = False
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

    ''' <summary>Copies the sequences of the list to the clipboard, one a line.</summary>
    Public Sub Copiar_Sequencias_Area_De_Transferencia()
        Clipboard.SetText(String.Join(Environment.NewLine, Lista.Select(Function(S) S.Sequencia.ToString())))
    End Sub

End Class
