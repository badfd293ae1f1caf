Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Venda_Documentos_Impressoes_Testes

    <Fact>
    Public Sub NFCe_Da_Venda_Sai_No_Modelo_Que_O_Danfe_Procura()
        Dim Nota As New Classe_Movimento_NFe(Nothing, Identificacao_Documento.NFCe)
        Assert.Equal("65", Nota.Modelo)
        Assert.Equal(Nota.Modelo, Classe_Movimento_Documentos_Fiscais.Modelo_De(Identificacao_Documento.NFCe))
    End Sub

    <Fact>
    Public Sub Carne_Imprime_As_Contas_De_Carne_Do_Acerto_Da_Venda_Por_Vencimento()
        Dim Contas = {Conta(1, 5, Tipos_Conta.Cheque, #3/1/2026#), Conta(2, 5, Tipos_Conta.Carne, #4/1/2026#),
                      Conta(3, 5, Tipos_Conta.Carnê, #3/15/2026#), Conta(4, 9, Tipos_Conta.Carne, #2/1/2026#)}.AsQueryable()

        Dim Impressas = Modulo_Relatorios.Contas_Dos_Acertos(Contas, {5}.AsQueryable(), Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne())
        Assert.Equal({3, 2}, Impressas.Select(Function(C) C.Ordem).ToArray())
    End Sub

    <Fact>
    Public Sub Ticket_Sem_O_Movimento_Nao_Tem_O_Que_Imprimir()
        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia)(Sub() Modulo_Relatorios.Texto_Movimento(7, 0))
        Assert.Equal("Não há movimento para imprimir.", Erro.Message)
    End Sub

    Private Shared Function Conta(Ordem As Integer, Acerto As Integer, Tipo As Tipos_Conta, Vencimento As Date) As Financeiro_Contas
        Return New Financeiro_Contas With {.Ordem = Ordem, .Ordem_Formas_Recebimento_Pagamento = Acerto,
                                           .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo), .Data_Vencimento = Vencimento}
    End Function

End Class
