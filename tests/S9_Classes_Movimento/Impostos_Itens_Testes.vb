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
    ''' A purchase of P1 10 x 8,50 and P2 4 x 12,25 with 20,00 of freight typed as paid apart (Com_CIF) to carrier T1 typed by
    ''' its code: the products share it, the purchase's total stays 134,00, and once its finance is effected the freight's
    ''' payment is its own payable to the carrier's customer, of the freight's description, related to the purchase's accounts.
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
                Compra.Linha.Tipo_Recebimento_Frete_Enum = CStr(S9_Ambiente.Enumerador.Tipo_Recebimento_Frete.Com_CIF)
                Compra.Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Chave = "401"
                Compra.Controlador_Formas_Recebimento_Pagamento_Frete.Controlador_Parcelamento.Lista_Formas_Contas.Add(
                    New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = "1", .Valor = 20D, .Numero_Parcela = 1, .Quantidade_Parcelas = 1, .Data_Vencimento = #7/10/2026#})
                Compra.Gravar()
                Compra.Linha.Efetivando_Financeiro = True
                Compra.Efetiva_GravaAsync().Wait()
                Fretes.AddRange(Compra.Controlador_Itens.Lista_Produtos_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Frete_Valor))
                Total = Compra.Linha.Preco_Final_Somado
            End Sub, Transportadora_T1)
        Assert.Equal({12.69D, 7.31D}, Fretes)
        Assert.Equal(134D, Total)
        Dim Conta = Servidor.Inserida("Financeiro_Contas")
        Assert.Equal({"20", "7", "Frete NF 401"}, {Conta("Valor_Total"), Conta("Ordem_Cli_For"), Conta("Descricao")}.Select(Function(V) CStr(V)))
    End Sub

    ''' <summary>Carrier T1 (code 401), whose register's customer is 7.</summary>
    Private Shared ReadOnly Property Transportadora_T1 As New Dictionary(Of String, IEnumerable) From {
        {"View_Frete_Transporte_Transportadora", {New View_Frete_Transporte_Transportadora With {.Ordem = 4, .Codigo = "401", .Nome = "T1", .Ordem_Cli_For = 7}}}}

    ''' <summary>
    ''' Two new purchases on one entry screen, each of P1 10 x 8,50 with 20,00 of freight and carrier T1 typed by its code in the
    ''' freight panel's box: the carrier shows its name and gives its customer, which "Informar Pagamento" asks with Pago_Junto;
    ''' each purchase's delivery is written with the carrier; the freight paid with the receipt is a payable to the customer,
    ''' and with "who pays" left as it comes none is written.
    ''' </summary>
    <Fact>
    Public Sub Transportadora_Digitada_Vai_Com_A_Entrada_E_O_Frete_Ao_Seu_Cliente()
        Dim Detalhes As New List(Of Object)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                For Each Quem_Paga In {CStr(S9_Ambiente.Enumerador.Tipo_Recebimento_Frete.Pago_Junto), Nothing}
                    Nova_Compra_De_P1(Compra)
                    Compra.Linha.Tipo_Recebimento_Frete_Enum = Quem_Paga
                    Compra.Linha.Frete_Valor_Separado_Somado = 20D
                    Compra.Linha.Frete_Descricao_Conta = "Frete " & If(Quem_Paga, "sem quem paga")
                    Campos_Ligados_Testes.Escrever(Compra, Campos_Ligados_Testes.Caminho("UC_Frete_Entrada", "Busca_Transportadora", "Text"), "401")
                    Dim Transportadora = Compra.Controlador_Movimento_Entrega.Detalhe_Transportadora
                    Detalhes.AddRange({Transportadora.Detalhe, Transportadora.Valor_Adicional})
                    Compra.Controlador_Formas_Recebimento_Pagamento_Frete.Controlador_Parcelamento.Lista_Formas_Contas.Add(
                        New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = "1", .Valor = 20D, .Numero_Parcela = 1, .Quantidade_Parcelas = 1, .Data_Vencimento = #7/10/2026#})
                    Compra.Gravar()
                    Compra.Linha.Efetivando_Financeiro = True
                    Compra.Efetiva_GravaAsync().Wait()
                Next
            End Sub, Transportadora_T1)
        Dim Inseridas = Function(Tabela As String, Coluna As String) Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[" & Tabela & "]("), CStr(Servidor.Valores(I)(Coluna)), Nothing)).Where(Function(V) V IsNot Nothing)
        Assert.Equal({"401 - T1", 7, "401 - T1", 7}, Detalhes)
        Assert.Equal({"4", "4"}, Inseridas("Movimento_Entrega", "Ordem_Transportadora"))
        Assert.Equal({"Frete 2"}, Inseridas("Financeiro_Contas", "Descricao"))
        Assert.Equal({"7"}, Inseridas("Financeiro_Contas", "Ordem_Cli_For"))
    End Sub

    ''' <summary>
    ''' On one entry screen: carrier 1 (customer 4) and 50,00 of freight paid with the receipt, "Informar Pagamento" and 50,00
    ''' paid; then carrier 2 (customer 5) typed: a save writes no payable to carrier 1, the receipt's check refuses the freight
    ''' unpaid, and "Informar Pagamento" is of customer 5 and 50,00, of 60,00 once the freight is 60,00, and pressed again with
    ''' nothing changed keeps what was paid; saved twice more, the entry has one payable, to customer 5, of 60,00.
    ''' </summary>
    <Fact>
    Public Sub Pagamento_Do_Frete_Segue_A_Transportadora_E_O_Valor_Mostrados()
        Dim Informados As New List(Of Decimal), Mesmo_Pagamento As Boolean
        Dim Transportadoras As New Dictionary(Of String, IEnumerable)
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Compra As New Classe_Movimento_Entrada_Tela_Entrada
                Nova_Compra_De_P1(Compra)
                Compra.Linha.Tipo_Recebimento_Frete_Enum = CStr(S9_Ambiente.Enumerador.Tipo_Recebimento_Frete.Pago_Junto)
                Compra.Linha.Frete_Descricao_Conta = "Frete NF 77"
                Dim Digitar = Sub(Ordem As Integer, Cliente As Integer, Valor As Decimal)
                                  Transportadoras("View_Frete_Transporte_Transportadora") = {New View_Frete_Transporte_Transportadora With {.Ordem = Ordem, .Codigo = CStr(Ordem), .Nome = "T" & Ordem, .Ordem_Cli_For = Cliente}}
                                  Campos_Ligados_Testes.Escrever(Compra, Campos_Ligados_Testes.Caminho("UC_Frete_Entrada", "Busca_Transportadora", "Text"), CStr(Ordem))
                                  Campos_Ligados_Testes.Escrever(Compra, Campos_Ligados_Testes.Caminho("UC_Frete_Entrada", "Valor_Pago_Separado", "Valor"), Valor)
                              End Sub
                Dim Informar = Function() As Classe_Formas_Recebimento_Pagamento_v2
                                   Dim Formas = Compra.Controlador_Formas_Recebimento_Pagamento_Frete
                                   Informados.AddRange({Formas.Linha.Ordem_Cli_For, Formas.Total_Contas})
                                   Return Formas
                               End Function
                Dim Pagar = Sub(Formas As Classe_Formas_Recebimento_Pagamento_v2)
                                Formas.Controlador_Parcelamento.Lista_Formas_Contas.Add(
                                    New Financeiro_Formas_Recebimento_Pagamento_Contas_v2 With {.Tipo = "1", .Valor = Formas.Total_Contas, .Numero_Parcela = 1, .Quantidade_Parcelas = 1, .Data_Vencimento = #7/10/2026#})
                                Formas.Confirmar_Recebimento(True)
                            End Sub
                Digitar(1, 4, 50D)
                Pagar(Informar())
                Dim Gravar_Entrada = Sub()
                                         Compra.Gravar()
                                         Compra.Linha.Efetivando_Financeiro = True
                                         Compra.Efetiva_GravaAsync().Wait()
                                     End Sub
                Digitar(2, 5, 50D)
                Gravar_Entrada()
                Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Campo_Incorreto)(Sub() Compra.Controlador_Formas_Recebimento_Pagamento_Frete.Validar_Dados())
                Informar()
                Digitar(2, 5, 60D)
                Dim Pagamento = Informar()
                Pagar(Pagamento)
                Mesmo_Pagamento = Informar() Is Pagamento AndAlso Pagamento.Valor_Faltante = 0
                Gravar_Entrada()
                Gravar_Entrada()
            End Sub, Transportadoras)
        Assert.Equal({4D, 50D, 5D, 50D, 5D, 60D, 5D, 60D}, Informados)
        Assert.True(Mesmo_Pagamento)
        Dim Contas = Servidor.Comandos.Select(Function(C, I) If(C.StartsWith("INSERT [dbo].[Financeiro_Contas]("), Servidor.Valores(I), Nothing)).Where(Function(V) V IsNot Nothing)
        Assert.Equal({"5", "60"}, Contas.SelectMany(Function(V) {CStr(V("Ordem_Cli_For")), CStr(V("Valor_Total"))}))
    End Sub

    ''' <summary>A new purchase on the entry screen Compra, of P1 10 x 8,50.</summary>
    Private Shared Sub Nova_Compra_De_P1(Compra As Classe_Movimento_Entrada_Tela_Entrada)
        Compra.Nova_Linha()
        Dim Item = Compra.Controlador_Itens.Instanciar_Linha()
        Item.Linha_Banco_Dados.Tipo = "P"
        Item.Quantidade = 10D
        Item.Preco_Unitario = 8.5D
        Compra.Controlador_Itens.Lista_Adiciona_Linha(Item)
    End Sub

End Class
