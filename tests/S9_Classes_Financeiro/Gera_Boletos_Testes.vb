Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Gera_Boletos_Testes

    <Fact>
    Public Sub Nosso_Numero_Segue_O_Ultimo_Da_Conta_Bancaria()
        Assert.Equal("1", Classe_Gera_Boletos.Proximo_Nosso_Numero(Nothing))
        Assert.Equal("000726", Classe_Gera_Boletos.Proximo_Nosso_Numero("000725"))
        Assert.Equal("100", Classe_Gera_Boletos.Proximo_Nosso_Numero("99"))
    End Sub

    <Fact>
    Public Sub Boleto_Da_Conta_Leva_Banco_Filial_Cliente_E_Textos()
        Dim Conta As New Financeiro_Contas With {.Ordem = 42, .Valor_Total = 45.5D, .Nosso_Numero = "725",
                                                 .Data_Vencimento = New Date(2014, 5, 9), .Data_Emissao = New Date(2013, 10, 9)}
        Dim Banco As New Contas_Bancarias With {.Agencia = "2313", .Numero_Conta = "0015040", .Carteira = "102", .Codigo_Beneficiario = "275733",
                                                .Texto_Demonstrativo = "Referente a compras", .Texto_Instrucao = "Não receber após o vencimento"}
        Dim Filial As New Filiais With {.Nome = "Loja", .CNPJ = "11222333000181"}
        Dim Cliente As New Cli_For With {.Nome = "Maria", .CPF = "12345678909", .Endereco = "Rua A", .Numero = "10", .Cidade = "Campinas",
                                         .Endereco_Cob = "Caixa Postal 5", .Cidade_Cob = "Jundiaí", .Instrucao1 = "Cobrar juros"}

        Dim Boleto = Classe_Gera_Boletos.Montar_Boleto(JaltaRio_Boletos.Bancos.Santander, Conta, Banco, Filial, Cliente, "")
        Boleto.Calcular_Codigo_de_Barras()

        Assert.Equal("Loja", Boleto.Beneficiario_Info.Nome)
        Assert.Equal("275733", Boleto.Beneficiario_Info.Codigo)
        Assert.Equal("Maria", Boleto.Pagador_Info.Nome)
        Assert.Equal("12345678909", Boleto.Pagador_Info.Documento)
        Assert.Equal("Caixa Postal 5", Boleto.Pagador_Info.Endereco_Logradouro)
        Assert.Equal("Jundiaí", Boleto.Pagador_Info.Cidade)
        Assert.Equal("42", Boleto.Boleto_Info.Numero_Documento)
        Assert.Equal("Referente a compras", Boleto.Boleto_Info.Demonstrativo)
        Assert.Equal("Não receber após o vencimento" & vbCrLf & "Cobrar juros", Boleto.Boleto_Info.Instrucoes)
        Assert.Equal(44, Boleto.Codigo_Barras.Length)
        Assert.StartsWith("0339", Boleto.Codigo_Barras)

        Dim Com_Texto = Classe_Gera_Boletos.Montar_Boleto(JaltaRio_Boletos.Bancos.Santander, Conta, Banco, Filial, Cliente, "Carnê de maio")
        Assert.Equal("Carnê de maio", Com_Texto.Boleto_Info.Demonstrativo)
    End Sub

End Class
