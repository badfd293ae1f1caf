Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Registros_PAF_Testes

    <Fact>
    Public Sub Produto_Do_Estoque_Parcial_Entra_Uma_Vez()
        Dim Controlador As New Classe_Registros_PAF
        Assert.False(Controlador.Adicionar_Produto())
        Controlador.Detalhe_Produto.Linha_Detalhe = New Prod_Serv With {.Ordem = 7}
        Assert.True(Controlador.Adicionar_Produto())
        Controlador.Detalhe_Produto.Linha_Detalhe = New Prod_Serv With {.Ordem = 7}
        Assert.False(Controlador.Adicionar_Produto())
    End Sub

    ''' <summary>
    ''' Two coupon sales of a day, one in cash and one by credit card, and two products of a partial stock write U1, A2 x 2,
    ''' P2 x 2, E2 x 2 and E3 in the layout's widths; partial stock with no product is refused and writes no file.
    ''' </summary>
    <Fact>
    Public Sub Registros_Nas_Larguras_Do_Layout_E_Recusa_Sem_Arquivo()
        Dim Arquivo = IO.Path.Combine(IO.Path.GetTempPath(), "Registros_PAF_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {
            {"Cli_For", {New Cli_For With {.Ordem = 5, .Inscricao_Municipal = "998877"}}},
            {"Financeiro_Formas_Recebimento_Pagamento_v2 JOIN", {New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 1, .Ordem_Movimento = 7, .Data = #5/10/2026#, .Dinheiro_Valor = 60D, .Troco = 10D},
                                                                 New Financeiro_Formas_Recebimento_Pagamento_v2 With {.Ordem = 2, .Ordem_Movimento = 8, .Data = #5/10/2026#}}},
            {"Financeiro_Contas", {New Financeiro_Contas With {.Ordem_Formas_Recebimento_Pagamento_Origem = 2, .Tipo = CStr(Ex_Enumeradores.Ler_Codigo(Tipos_Conta.Cart_o_de_Cr_dito)), .Valor_Total = 123.45D}}},
            {"Movimento_Documentos_Fiscais", {New Movimento_Documentos_Fiscais With {.Ordem_Movimento = 7, .Modelo = "2D"}, New Movimento_Documentos_Fiscais With {.Ordem_Movimento = 8, .Modelo = "2D"}}},
            {"Unidades_Venda", {New Unidades_Venda With {.Ordem = 1, .Codigo = "UN"}}},
            {"Prod_Serv_Precos", {New Prod_Serv_Precos With {.Ordem_Prod_Serv = 9, .Preco = 12.5D}, New Prod_Serv_Precos With {.Ordem_Prod_Serv = 10, .Preco = 3D}}},
            {"View_Classe_Imposto_Operacao", {New View_Classe_Imposto_Operacao With {.Ordem_Classe_Imposto = 4, .Estados = "SP", .Imp_Fiscal_Tipo_Produto = "T", .Imp_Fiscal_Percentual_Produto = 18D}}}}
        Dim Controlador As New Classe_Registros_PAF With {.Data_Inicial = #5/1/2026#, .Data_Final = #5/31/2026#, .Arquivo = Arquivo, .Estoque_Parcial = True,
                                                         .Impressora = New Parametros_Fiscal With {.Numero_Serie = "BE0912", .Marca = "Bematech", .Modelo = "MP-4200 FI", .MF_Adicional = ""}}
        Dim Mensagens As New List(Of String)
        AddHandler Controlador.Mensagem, Sub(Texto) Mensagens.Add(Texto)

        Assert.Equal("Produtos", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Gerar_Arquivo()).Nome_Campo)
        Assert.False(IO.File.Exists(Arquivo))

        For Each Produto In {New Prod_Serv With {.Ordem = 9, .Codigo = "P1", .Nome = "Produto 1", .Ordem_Unidade_Venda = 1, .Ordem_Classe_Imposto_Saida = 4, .Tipo = "N", .Tipo_Item = "00"},
                             New Prod_Serv With {.Ordem = 10, .Codigo = "P2", .Nome = "Produto 2", .Ordem_Unidade_Venda = 1, .Ordem_Classe_Imposto_Saida = 4, .Tipo = "N", .Tipo_Item = "04"}}
            Controlador.Detalhe_Produto.Linha_Detalhe = Produto
            Controlador.Adicionar_Produto()
        Next
        Try
            Consultas_Traduzidas_Testes.Servidor(Sub()
                                                     S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .CNPJ = "12.345.678/0001-90", .IE = "110.042.490.114",
                                                                                                                  .Razao_Social = "Loja Um Ltda", .UF = "SP", .Ordem_Cli_For = 5}
                                                     Controlador.Gerar_Arquivo()
                                                 End Sub, Linhas)
            Dim Registros = IO.File.ReadAllLines(Arquivo, Text.Encoding.GetEncoding("ISO-8859-1"))
            Dim CNPJ = "12345678000190"
            Assert.Equal({"U1" & CNPJ & "110042490114  998877        " & "Loja Um Ltda".PadRight(50),
                          "A220260510" & "Cartão de Crédito".PadRight(25) & "1000000012345",
                          "A220260510" & "Dinheiro".PadRight(25) & "1000000005000",
                          "P2" & CNPJ & "P1".PadRight(14) & "Produto 1".PadRight(50) & "UN    ATT1800000000001250",
                          "P2" & CNPJ & "P2".PadRight(14) & "Produto 2".PadRight(50) & "UN    APT1800000000000300",
                          "E2" & CNPJ & "P1".PadRight(14) & "Produto 1".PadRight(50) & "UN    +000000000",
                          "E2" & CNPJ & "P2".PadRight(14) & "Produto 2".PadRight(50) & "UN    +000000000"}, Registros.Take(7))
            Assert.Matches("^E3" & "BE0912".PadRight(20) & " ECF-IF " & "Bematech".PadRight(20) & "MP-4200 FI".PadRight(20) & "\d{14}$", Registros.Last())
            Assert.Equal(8, Registros.Length)
            Assert.Contains("Lendo as vendas do período...", Mensagens)
        Finally
            IO.File.Delete(Arquivo)
        End Try
    End Sub

End Class
