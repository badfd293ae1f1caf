Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Recibos_Testes

    <Fact>
    Public Sub Recibo_Soma_O_Pago_E_Mostra_Uma_Linha_Por_Conta_Oito_Por_Pagina()
        Dim Contas As New List(Of IFinanceiro_Contas)
        For I = 1 To 10
            ' The first account was charged 12 (interest); the others their value of 10.
            Contas.Add(New Financeiro_Contas With {.Ordem = I, .Descricao = "Parcela " & I, .Valor_Total = 10D, .Valor_Total_Cobrado = If(I = 1, 12D, 0D),
                                                   .Data_Vencimento = New Date(2026, I, 5)})
        Next
        Dim Recibo As New Classe_Financeiro_Recibos(Tela_De_Origem.Contas_A_Receber, False)
        Recibo.Gerar(Contas)

        Assert.Equal(102D, Recibo.Linha.Valor)
        Assert.Equal(2, Recibo.Total_Paginas)
        Assert.StartsWith("Parcela 1 - Venc. 05/01/2026", Recibo.Linha.Linha_Obs_1)
        Assert.StartsWith("Parcela 8", Recibo.Linha.Linha_Obs_8)

        Recibo.Avanca_Pagina(False)
        Assert.Equal(2, Recibo.Pagina_Atual)
        Assert.StartsWith("Parcela 9", Recibo.Linha.Linha_Obs_1)
        Assert.Equal("", Recibo.Linha.Linha_Obs_3)

        ' A line typed on the page is kept when paging back.
        Recibo.Linha.Linha_Obs_3 = "Obs"
        Recibo.Volta_Pagina(True)
        Assert.Equal(11, Recibo.Linhas_Recibo.Count)
        Assert.Equal("Obs", Recibo.Linhas_Recibo(10))
    End Sub

    <Fact>
    Public Sub Recibo_Sem_Detalhe_Resume_As_Contas_Numa_Linha_Com_O_Saldo_Em_Aberto()
        Dim Recibo As New Classe_Financeiro_Recibos(Tela_De_Origem.Contas_A_Receber, False) With {
            .Lista_Contas_Em_Aberto = New List(Of Financeiro_Contas) From {New Financeiro_Contas With {.Valor_Total = 90D, .Valor_Pago = 30D}}}
        Recibo.Gerar(New List(Of IFinanceiro_Contas) From {New Financeiro_Contas With {.Valor_Total = 10D}, New Financeiro_Contas With {.Valor_Total = 15D}}, True, False)

        Assert.Equal(2, Recibo.Linhas_Recibo.Count)
        Assert.StartsWith("Referente a 2 contas", Recibo.Linhas_Recibo(0))
        Assert.StartsWith("Saldo a vencer: R$", Recibo.Linhas_Recibo(1))
        Assert.Contains("60,00", Recibo.Linhas_Recibo(1))
    End Sub

    <Fact>
    Public Sub Recibo_E_Do_Cliente_Com_Nome_Documento_E_Endereco()
        Dim Recibo As New Recibos
        Classe_Financeiro_Recibos.Preencher_Pagador(Recibo, New Cli_For With {.Ordem = 7, .Nome = "José da Silva", .CPF = "123.456.789-09", .Endereco = "Rua A",
                                                                          .Numero = "10", .Bairro = "Centro", .Cidade = "Niterói", .Estado = "RJ", .CEP = "24020-000"})
        Assert.Equal(7, Recibo.Ordem_Cli_For)
        Assert.Equal({"José da Silva", "123.456.789-09"}, {Recibo.Nome_Cli_For, Recibo.CNPJ_CPF})
        Assert.Equal("Rua A, 10 - Centro - Niterói/RJ - 24020-000", Recibo.Endereco)

        Classe_Financeiro_Recibos.Preencher_Pagador(Recibo, New Cli_For With {.Nome = "Mercado", .CNPJ = "12.345.678/0001-90", .CPF = "1"})
        Assert.Equal({"12.345.678/0001-90", ""}, {Recibo.CNPJ_CPF, Recibo.Endereco})
    End Sub

    <Fact>
    Public Sub Busca_De_Recibos_Pelo_Periodo_De_Emissao_Ou_Pelo_Numero()
        Dim Lista = {New Recibos With {.Ordem = 1, .Data_Recibo = #3/1/2026 10:00:00 AM#},
                     New Recibos With {.Ordem = 2, .Data_Recibo = #3/5/2026 6:30:00 PM#},
                     New Recibos With {.Ordem = 3, .Data_Recibo = #3/6/2026#}}.AsQueryable()
        Dim Filtro As New Classe_Financeiro_Recibos_Filtro With {.Data_Inicial = #3/2/2026#, .Data_Final = #3/5/2026#}
        Assert.Equal({2}, Filtro.Aplicar(Lista).Select(Function(R) R.Ordem).ToArray())

        Filtro.Numero = 3
        Assert.Equal({3}, Filtro.Aplicar(Lista).Select(Function(R) R.Ordem).ToArray())
    End Sub

    ''' <summary>A receipt opened again on the kept screen (as the reprint opens it) is the one stored, changed elsewhere since.</summary>
    <Fact>
    Public Sub Recibo_Reaberto_Mostra_O_Que_Foi_Gravado_Desde_Entao()
        Dim Gravado As New Recibos With {.Ordem = 1}
        Dim Lidos As New List(Of String)
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Recibo As New Classe_Financeiro_Recibos(Tela_De_Origem.Contas_A_Receber, False)
                For Each Valor In {150D, 199D}
                    Gravado.Valor = Valor
                    Gravado.Descricao = "Editado " & Valor.ToString("0")
                    Assert.True(Recibo.Acha1(1, False))
                    Lidos.Add(Recibo.Linha.Valor.ToString("0") & " " & Recibo.Linha.Linha_Obs_1)
                Next
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Recibos", {Gravado}}})
        Assert.Equal({"150 Editado 150", "199 Editado 199"}, Lidos)
    End Sub

    ''' <summary>
    ''' The receipt of several accounts shows, where its boxes bind, the code and name of the branch it starts with and of the
    ''' customer chosen in its search (as the screen hands it over).
    ''' </summary>
    <Fact>
    Public Sub Recibo_De_Varias_Contas_Mostra_A_Filial_E_O_Cliente_Escolhidos()
        Const Tela = "Tela_Financeiro_Recibo_Varias_Contas"
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .Codigo = "3", .Nome = "Matriz"}
                Dim Recibo As New Classe_Financeiro_Recibos_Varias_Contas
                With Recibo.Detalhe_Cliente
                    .Desabilita_Buscas = True
                    .Valor_Salvar = 8
                    .Valor_Chave = "C8"
                    .Valor_Detalhe = "Cliente Oito"
                    .Desabilita_Buscas = False
                End With
                Assert.Equal({"3", "Matriz", "C8", "Cliente Oito"},
                             {"Filial_Busca", "Filial_Nome", "Cliente_Busca", "Cliente_Nome"}.Select(Function(C) CStr(Campos_Ligados_Testes.Ler(Recibo, Campos_Ligados_Testes.Caminho(Tela, C, "Text")))))
            End Sub)
    End Sub

End Class
