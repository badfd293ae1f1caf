Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Movimentacao_Por_Operacao_Relatorio_Testes

    Private Shared Function Item(Operacao As String, Direcao As String, Tipo As [Enum], Produto As String, Quantidade As Decimal) As Linha_Movimentacao_Por_Operacao
        Return New Linha_Movimentacao_Por_Operacao With {.Operacao = Operacao, .Tipo_Operacao = Direcao, .Tipo = If(Tipo Is Nothing, "ZZZ", CStr(Ex_Enumeradores.Ler_Codigo(Tipo))),
                                                         .Codigo = Produto, .Produto = Produto, .Quantidade = Quantidade, .Valor = Quantidade * 10}
    End Function

    Private Shared ReadOnly Itens As Linha_Movimentacao_Por_Operacao() = {
        Item("VENDA", "S", Operacao_Saida.Venda, "ARAME", 2),
        Item("PRE-VENDA", "S", Operacao_Saida.Pre_Venda, "ARAME", 1),
        Item("RECEBE CONSIGNADO", "E", Operacao_Entrada.Consignado, "BROCA", 4),
        Item("COMPRA", "E", Operacao_Entrada.Compra, "BROCA", 5),
        Item("BONIFICACAO", "E", Nothing, "COLA", 3),
        Item("BRINDE", "S", Nothing, "COLA", 1),
        Item("VENDA", "S", Operacao_Saida.Venda, "ARAME", 3),
        Item("TRANSF. RECEBIDA", "E", Operacao_Entrada.Transferencia, "BROCA", 1),
        Item("ENTREGA VEF", "S", Operacao_Saida.Entrega_VEF, "COLA", 1)}

    <Fact>
    Public Sub Lista_So_As_Operacoes_Dos_Tipos_Marcados_Na_Sua_Direcao()
        Dim Relatorio As New Classe_Movimentacao_Por_Operacao_Relatorio With {.Tipo_Operacao_Saida_Pre_Venda = True, .Tipo_Operacao_Entrada_Outros = True}
        Assert.Equal({"PRE-VENDA", "BONIFICACAO"}, Relatorio.Escolher(Itens).Select(Function(L) L.Operacao))

        ' The boxes of the kinds the screens name only (entry transfer, future delivery) stand for their kinds, not for Outros.
        Relatorio.Tipo_Operacao_Entrada_Transferencia = True
        Relatorio.Tipo_Operacao_Saida_Entrega_VEF = True
        Assert.Equal({"PRE-VENDA", "BONIFICACAO", "TRANSF. RECEBIDA", "ENTREGA VEF"}, Relatorio.Escolher(Itens).Select(Function(L) L.Operacao))

        Relatorio.Tipo_Operacao_Entrada_Transferencia = False
        Relatorio.Tipo_Operacao_Saida_Entrega_VEF = False
        Relatorio.Tipo_Operacao_Saida_Pre_Venda = False
        Relatorio.Tipo_Operacao_Entrada_Outros = False
        Relatorio.Lista = Relatorio.Escolher(Itens)
        Relatorio.Tipo_Relatorio = Tipo_Relatorios_Contas.Sintetico
        Dim Vendas = Relatorio.Montar_Linhas().Where(Function(L) L.Operacao = "VENDA").Single()
        Assert.Equal({5D, 50D}, {Vendas.Quantidade, Vendas.Valor})
        Assert.Equal(8, Relatorio.Montar_Linhas().Count)
    End Sub

    <Fact>
    Public Sub Exige_Filial_E_Periodo_Com_Os_Nomes_Que_A_Tela_Marca()
        Dim Relatorio As New Classe_Movimentacao_Por_Operacao_Relatorio
        Assert.Equal("Filial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisar_Vendas()).Nome_Campo)
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 1
        Relatorio.Data_Inicial = Nothing
        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Pesquisar_Vendas()).Nome_Campo)
    End Sub

End Class
