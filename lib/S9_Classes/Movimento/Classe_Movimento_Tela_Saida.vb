Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The routines the movement screens share on their movement: Desefetivar undoes what the movement effected.
''' </summary>
Public Class Classe_Movimento_Tela_Saida

    ''' <summary>
    ''' Undoes the movement's effect in one save: its items stop counting in the stock and its financial part is marked not
    ''' effected, its settlement's accounts and entries removed (Desfazer_Financeiro) and its financial order
    ''' (Ordem_Financeiro, the group of those accounts) cleared, all written with the movement (nothing when it effected
    ''' nothing). When that save fails nothing is undone: the movement and its settlement stay as read (the movement's
    ''' Gravacao_Concluida tells the screen why); a refusal is thrown. Tela is the screen that asked (the movement's own screen).
    ''' </summary>
    Public Shared Async Function Desefetivar(Controlador As Classe_Movimento, Tela As Object) As Task
        If Controlador Is Nothing OrElse Controlador.Linha Is Nothing OrElse Controlador.Linha.Ordem = 0 Then Exit Function
        If Not Controlador.Linha.Efetivado_Estoque.GetValueOrDefault() AndAlso Not Controlador.Linha.Efetivado_Financeiro Then Exit Function
        Dim Desfeito As Boolean
        Try
            If Controlador.Linha.Efetivado_Financeiro Then
                Desfazer_Financeiro(Controlador.Contexto_Linha, Controlador.Linha.Ordem)
                Controlador.Linha.Ordem_Financeiro = 0
            End If
            Controlador.Linha.Efetivado_Financeiro = False
            Desfeito = Await Controlador.Efetiva_Estoque(True, False)
        Finally
            If Not Desfeito Then Controlador.Cancela_Alteracoes()
        End Try
    End Function

    ''' <summary>
    ''' Removes, in Contexto (written by its next save), what the settlements of the movement Ordem_Movimento made, as
    ''' undoing an accounts settlement does (Classe_Financeiro_Contas_Lancamento_v2.Desefetivar): their open accounts and
    ''' their credit, tab-account and bank entries. The settlements keep their forms, which effecting the movement again
    ''' turns into accounts anew. Raises Campo_Incorreto when an account they made was settled since.
    ''' </summary>
    Public Shared Sub Desfazer_Financeiro(Contexto As S9DbContext, Ordem_Movimento As Integer)
        For Each Registro In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Where(Function(F) F.Ordem_Movimento = Ordem_Movimento).Select(Function(F) F.Ordem).ToList()
            Classe_Financeiro_Contas_Lancamento_v2.Desfazer_Geradas(Contexto, Registro, "Contas geradas por este movimento já foram baixadas; desfaça-as antes.")
        Next
    End Sub

End Class
