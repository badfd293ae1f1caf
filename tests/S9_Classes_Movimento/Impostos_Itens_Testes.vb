Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Impostos_Itens_Testes

    <Fact>
    Public Sub Frete_E_Despesas_Rateados_Entre_Os_Produtos_Entram_Na_Base_Do_ICMS()
        Dim Movimento As New Classe_Movimento_Saida_Tela_Saida
        Movimento.Linha = New S9_Classe_Dados.Movimento With {.Frete_Valor_Somado = 7D, .Despesa_Acessoria = 3D}
        Dim Itens = Movimento.Controlador_Itens
        Dim Total_Itens = {100D, 200D, 0D}
        Dim Lista As New List(Of Movimento_Item)
        For Each Valor In Total_Itens
            Dim Item As New Movimento_Item_Saida
            Item.Linha_Banco_Dados.Tipo = "P"
            Item.Quantidade = 1D
            Item.Preco_Unitario = Valor
            Item.Linha_Banco_Dados.ICMS_Normal_Percentual = 18D
            Itens.Lista_Adiciona_Linha(Item)
            Lista.Add(Item)
        Next

        Itens.Configurar_Impostos_Itens()

        Assert.Equal(103.33D, Lista(0).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(206.67D, Lista(1).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(0D, Lista(2).Linha_Banco_Dados.ICMS_Normal_Base)
        Assert.Equal(18.6D, Lista(0).Linha_Banco_Dados.ICMS_Normal_Valor)
        Assert.Equal({2.33D, 1D, 4.67D, 2D}, {Lista(0).Linha_Banco_Dados.Frete_Valor, Lista(0).Linha_Banco_Dados.Despesa_Acessoria, Lista(1).Linha_Banco_Dados.Frete_Valor, Lista(1).Linha_Banco_Dados.Despesa_Acessoria})

        ' A product removed leaves its share to the one left, and the movement's total is worked out again.
        Itens.Marca_Linha_Excluida(Lista(1))
        Assert.Equal({7D, 3D, 110D}, {Lista(0).Linha_Banco_Dados.Frete_Valor, Lista(0).Linha_Banco_Dados.Despesa_Acessoria, Lista(0).Linha_Banco_Dados.ICMS_Normal_Base})
        Assert.Equal(110D, Movimento.Linha.Preco_Final_Somado)
    End Sub

    ''' <summary>
    ''' A purchase of P1 10 x 8,50 and P2 4 x 12,25 with 20,00 of freight typed as paid apart (Com_CIF, the box's value):
    ''' the products share it, the purchase's total stays 134,00, and once its finance is effected the freight's payment
    ''' is its own payable to the carrier, of the freight's description, related to the purchase's accounts.
    ''' </summary>
    <Fact>
    Public Sub Frete_Pago_Separado_Rateado_Nos_Itens_E_Conta_Propria_Da_Transportadora()
        Dim Fretes As New List(Of Decimal), Total As Decimal
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                Compra.Nova_Linha()
                For Each Preco In {Tuple.Create(10D, 8.5D), Tuple.Create(4D, 12.25D)}
                    Dim Item = Compra.Controlador_Itens.Instanciar_Linha()
                    Item.Linha_Banco_Dados.Tipo = "P"
                    Item.Quantidade = Preco.Item1
                    Item.Preco_Unitario = Preco.Item2
                    Compra.Controlador_Itens.Lista_Adiciona_Linha(Item)
                Next
                Compra.Linha.Frete_Valor_Separado_Somado = 20D
                Compra.Linha.Frete_Descricao_Conta = "Frete NF 401"
                Compra.Controlador_Movimento_Entrega.Linha.Ordem_Transportadora = 7
                Compra.Controlador_Formas_Recebimento_Pagamento_Frete.Controlador_Parcelamento.Lista_Formas_Contas.Add(
                    New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = "1", .Valor = 20D, .Numero_Parcela = 1, .Quantidade_Parcelas = 1, .Data_Vencimento = #7/10/2026#})
                Compra.Gravar()
                Compra.Linha.Efetivando_Financeiro = True
                Compra.Efetiva_GravaAsync().Wait()
                Fretes.AddRange(Compra.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Frete_Valor))
                Total = Compra.Linha.Preco_Final_Somado
            End Sub)
        Assert.Equal({12.69D, 7.31D}, Fretes)
        Assert.Equal(134D, Total)
        Dim Conta = Servidor.Inserida("Financeiro_Contas")
        Assert.Equal({"20", "7", "Frete NF 401"}, {Conta("Valor_Total"), Conta("Ordem_Cli_For"), Conta("Descricao")}.Select(Function(V) CStr(V)))
    End Sub

End Class
