Imports S9_Classes
Imports Xunit

Public Class Estoque_Fiscal_Relatorios_Testes

    <Fact>
    Public Sub Relatorio_De_Estoque_Imprime_Pelo_Saldo_Conforme_As_Opcoes()
        Dim Relatorio As New Classe_Estoque_Relatorio
        Assert.Equal({True, False, False}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
        Relatorio.Imprimir_Menor_Zero = True
        Relatorio.Nao_Imprimir_Maior_Zero = True
        Assert.Equal({False, False, True}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
        Relatorio.Imprimir_Menor_Zero = False
        Relatorio.Imprimir_Menor_Igual_Zero = True
        Relatorio.Atualiza_Propriedades()
        Assert.True(Relatorio.Imprimir_Menor_Zero)
        Assert.Equal({False, True, True}, {5D, 0D, -2D}.Select(Function(E) Relatorio.Imprime(E)))
    End Sub

    ''' <summary>The stock available leaves out what the branch's open reservations hold, not those effected, undone or of another branch.</summary>
    <Fact>
    Public Sub Estoque_Disponivel_Desconta_As_Reservas_Abertas_Da_Filial()
        Dim Reserva = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Reserva))
        Dim Movimentos = {New S9_Classe_Dados.View_Movimento_Pesquisa With {.Ordem_Movimento = 1, .Tipo = Reserva, .Ordem_Filial = 1},
                          New S9_Classe_Dados.View_Movimento_Pesquisa With {.Ordem_Movimento = 2, .Tipo = Reserva, .Ordem_Filial = 1, .Estoque_Efetivado = True},
                          New S9_Classe_Dados.View_Movimento_Pesquisa With {.Ordem_Movimento = 3, .Tipo = Reserva, .Ordem_Filial = 2},
                          New S9_Classe_Dados.View_Movimento_Pesquisa With {.Ordem_Movimento = 4, .Tipo = "VND", .Ordem_Filial = 1}}.AsQueryable()
        Dim Itens = {1, 1, 2, 3, 4}.Select(Function(M, I) New S9_Classe_Dados.View_Movimento_Prod_Serv With {.Ordem_Movimento = M, .Ordem_Prod_Serv = 9, .Quantidade = I + 1}).AsQueryable()

        Assert.Equal(3D, Classe_Estoque_Relatorio.Reservados(Itens, Movimentos, 1)(9))
    End Sub

End Class
