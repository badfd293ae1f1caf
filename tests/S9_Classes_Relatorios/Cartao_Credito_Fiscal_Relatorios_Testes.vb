Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Cartao_Credito_Fiscal_Relatorios_Testes

    Private Shared Function Codigo(Valor As System.Enum) As String
        Return Classe_Financeiro_Contas_Filtros_v2.Codigo(Valor)
    End Function

    <Fact>
    Public Sub Cartoes_A_Receber_Da_Filial_Dos_Tipos_Marcados_Pela_Data_Considerada()
        Dim Receber = Codigo(Pagar_Receber.Receber), Credito = Codigo(Tipos_Conta.Cart_o_de_Cr_dito), Debito = Codigo(Tipos_Conta.Cart_o_de_D_bito)
        Dim Conta = Function(Ordem As Integer, Pagar_Receber As String, Tipo As String, Filial As Integer, Emissao As Date, Vencimento As Date) _
                        New Financeiro_Contas With {.Ordem = Ordem, .Pagar_Receber = Pagar_Receber, .Tipo = Tipo, .Ordem_Filial = Filial, .Data_Emissao = Emissao, .Data_Vencimento = Vencimento}
        Dim Contas = {Conta(1, Receber, Credito, 1, #1/5/2026#, #2/5/2026#),
                      Conta(2, Receber, Debito, 1, #1/6/2026#, #1/6/2026#),
                      Conta(3, Codigo(Pagar_Receber.Pagar), Credito, 1, #1/5/2026#, #1/5/2026#),
                      Conta(4, Receber, Credito, 2, #1/5/2026#, #1/5/2026#),
                      Conta(5, Receber, Codigo(Tipos_Conta.Boleto), 1, #1/5/2026#, #1/5/2026#)}.AsQueryable()
        Dim Relatorio As New Classe_Cartao_Credito_Relatorio With {.Data_Inicial = #1/1/2026#, .Data_Final = #1/31/2026#, .Cartao_Debito = False}
        Relatorio.Detalhe_Filial.Desabilita_Buscas = True
        Relatorio.Detalhe_Filial.Valor_Salvar = 1

        Assert.Empty(Relatorio.Monta_Query(Contas))
        Relatorio.Cartao_Debito = True
        Assert.Equal({2}, Relatorio.Monta_Query(Contas).Select(Function(C) C.Ordem).ToArray())
        Relatorio.Data_Considerar = Classe_Cartao_Credito_Relatorio.Emissao
        Assert.Equal({1, 2}, Relatorio.Monta_Query(Contas).Select(Function(C) C.Ordem).OrderBy(Function(O) O).ToArray())

        Relatorio.Cartao_Credito = False : Relatorio.Cartao_Debito = False : Relatorio.Cartao_Convenio = False
        Assert.Equal("Tipo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Relatorio.Validar()).Nome_Campo)
    End Sub

End Class
