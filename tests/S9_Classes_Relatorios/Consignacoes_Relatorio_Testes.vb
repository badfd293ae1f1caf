Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Consignacoes_Relatorio_Testes

    Private Shared Function Consignado(Sequencia As Integer, Data As Date, Cliente As Integer, Produto As Integer, Enviado As Decimal) As Linha_Consignacao_Relatorio
        Return New Linha_Consignacao_Relatorio With {.Sequencia = Sequencia, .Data = Data, .Ordem_Cli_For = Cliente, .Cli_For = "C" & Cliente,
                                                     .Ordem_Prod_Serv = Produto, .Produto = "P" & Produto, .Enviado = Enviado, .Preco_Unitario = 2D}
    End Function

    <Fact>
    Public Sub Devolucoes_E_Vendas_Acertam_As_Consignacoes_Mais_Antigas_E_So_As_Abertas_Saem()
        Dim Devolucao = Classe_Consignacoes_Relatorios.Tipo_Movimento(Tipos_Operacao.Saida, "E", CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_Consignacao)))
        Dim Venda = Classe_Consignacoes_Relatorios.Tipo_Movimento(Tipos_Operacao.Saida, "S", CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda_Consignado)))
        Assert.Equal(Classe_Consignacoes_Relatorios.Tipos_Movimento_Consignacao.Nenhum,
                     Classe_Consignacoes_Relatorios.Tipo_Movimento(Tipos_Operacao.Entrada, "E", CStr(Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Devolucao_Consignacao))))

        Dim Abertas = Classe_Consignacoes_Relatorios.Consignacoes_Abertas(
            {Consignado(12, #5/10/2026#, 1, 7, 4), Consignado(10, #5/2/2026#, 1, 7, 5), Consignado(11, #5/3/2026#, 2, 7, 3), Consignado(10, #5/2/2026#, 1, 8, 1)},
            {(1, 7, 0, 0, 0, #5/20/2026#, Devolucao, 3D), (1, 7, 0, 0, 0, #5/21/2026#, Venda, 4D), (2, 7, 0, 0, 0, #5/21/2026#, Venda, 1D)})

        Assert.Equal({"10 P8", "11 P7", "12 P7"}, Abertas.Select(Function(L) L.Sequencia & " " & L.Produto))
        Dim Doze = Abertas.Last()
        Assert.Equal({4D, 0D, 2D, 2D, 4D}, {Doze.Enviado, Doze.Devolvido, Doze.Vendido, Doze.Saldo, Doze.Valor_Saldo})
        Assert.Equal({3D, 1D, 2D}, {Abertas(1).Enviado, Abertas(1).Vendido, Abertas(1).Saldo})

        Dim Por_Consignacao = Classe_Consignacoes_Relatorios.Montar_Layout(Abertas, Tipo_Layout_Consignacao.Sintetico)
        Assert.Equal({"10 1", "11 2", "12 2"}, Por_Consignacao.Select(Function(L) L.Sequencia & " " & L.Saldo))
    End Sub

    <Fact>
    Public Sub Exige_Filial_E_Periodo_E_Corporate_Para_Por_Produto_E_Proximo_Acerto()
        Dim Relatorio As New Classe_Consignacoes_Relatorios(Relatorios.Tipo_Relatorio_Movimento_Tipo_Movimento.Saida)
        Assert.Equal(Tipos_Operacao.Saida, Relatorio.Entrada_Saida)
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Detalhe_Filiais.Desabilita_Buscas = True
        Relatorio.Detalhe_Filiais.Valor_Salvar = 1
        Relatorio.Data_Final = Nothing
        Assert.Equal("Data Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
        Relatorio.Data_Final = Date.Today
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Ambiente.Seguranca.Habilita_Corporate = False
            Relatorio.Tipo_Layout = Tipo_Layout_Consignacao.Por_Produto
            Assert.Equal("Layout", Assert.Throws(Of Campo_Corporate)(Sub() Relatorio.Validar()).Nome_Campo)
            Relatorio.Tipo_Layout = Tipo_Layout_Consignacao.Analitico
            Relatorio.Trocar_Data = True
            Assert.Equal("Proximo Acerto Data Inicial", Assert.Throws(Of Campo_Corporate)(Sub() Relatorio.Validar()).Nome_Campo)
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
