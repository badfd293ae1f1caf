Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The routines the movement screens share on their movement: Desefetivar undoes what the movement effected.
''' </summary>
Public Class Classe_Movimento_Tela_Saida

    ''' <summary>
    ''' Undoes the movement's effect: its items stop counting in the stock and its financial part is marked not
    ''' effected, its settlement's accounts and entries removed (Desfazer_Financeiro), and the movement is written (nothing
    ''' when it effected nothing). Tela is the screen that asked (the movement's own screen).
    ''' </summary>
    Public Shared Async Function Desefetivar(Controlador As Classe_Movimento, Tela As Object) As Task
        If Controlador Is Nothing OrElse Controlador.Linha Is Nothing OrElse Controlador.Linha.Ordem = 0 Then Exit Function
        If Not Controlador.Linha.Efetivado_Estoque.GetValueOrDefault() AndAlso Not Controlador.Linha.Efetivado_Financeiro Then Exit Function
        If Controlador.Linha.Efetivado_Financeiro Then Desfazer_Financeiro(Controlador.Linha.Ordem)
        Controlador.Linha.Efetivado_Financeiro = False
        ' A failed write is told to the screen by the movement's Gravacao_Concluida.
        Await Controlador.Efetiva_Estoque(True, False)
    End Function

    ''' <summary>
    ''' Removes what the settlements of the movement Ordem_Movimento made, as undoing an accounts settlement does
    ''' (Classe_Financeiro_Contas_Lancamento_v2.Desefetivar): their open accounts and their credit, tab-account and bank
    ''' entries. The settlements keep their forms, which effecting the movement again turns into accounts anew. Raises
    ''' Campo_Incorreto when an account they made was settled since.
    ''' </summary>
    Public Shared Sub Desfazer_Financeiro(Ordem_Movimento As Integer)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Contas = Contexto.Set(Of Financeiro_Contas)()
            For Each Registro In Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Where(Function(F) F.Ordem_Movimento = Ordem_Movimento).Select(Function(F) F.Ordem).ToList()
                Dim Geradas = Contas.Where(Function(C) C.Ordem_Formas_Recebimento_Pagamento_Origem = Registro).ToList()
                If Classe_Financeiro_Contas_Lancamento_v2.Baixadas_Desde(Geradas) Then
                    Throw New Campo_Incorreto("Situação", "Contas geradas por este movimento já foram baixadas; desfaça-as antes.")
                End If
                Classe_Formas_Recebimento_Pagamento_v2.Desfazer_Lancamentos(Contexto, Registro, True)
                Contas.RemoveRange(Geradas)
            Next
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
