Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Fluxo_Caixa_Relatorio_Testes

    Private Shared Function Conta(Pagar_Receber As Pagar_Receber, Tipo As Tipos_Conta, Vencimento As Date, Valor As Decimal, Optional Pago As Decimal = 0D) As Financeiro_Contas
        Return New Financeiro_Contas With {.Pagar_Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber), .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo),
                                           .Data_Vencimento = Vencimento, .Valor_Total = Valor, .Valor_Pago = Pago}
    End Function

    <Fact>
    Public Sub Fluxo_Dia_A_Dia_Com_O_Que_Falta_Receber_E_Pagar_E_Saldo_Acumulado()
        ' Friday to Monday; the weekend is not worked, so Saturday (nothing due) is not listed.
        Dim Fluxo As New Classe_Fluxo_Caixa_Relatorio With {.Data_Inicial = #1/9/2026#, .Data_Final = #1/12/2026#, .Saldo_Inicial = 1000D, .Cheques = False}
        Dim Contas = {Conta(Pagar_Receber.Receber, Tipos_Conta.Boleto, #1/9/2026 10:00:00 AM#, 100D, 20D),
                      Conta(Pagar_Receber.Pagar, Tipos_Conta.Duplicata, #1/11/2026#, 300D),
                      Conta(Pagar_Receber.Receber, Tipos_Conta.Cart_o_de_Cr_dito, #1/12/2026#, 50D),
                      Conta(Pagar_Receber.Pagar, Tipos_Conta.Cheque_Pre, #1/12/2026#, 40D)}

        Dim Dias = Fluxo.Montar_Fluxo(Contas, New Date() {})

        Assert.Equal({#1/9/2026#, #1/11/2026#, #1/12/2026#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({80D, 0D, 50D}, Dias.Select(Function(D) D.Receber))
        Assert.Equal({0D, 300D, 0D}, Dias.Select(Function(D) D.Pagar))
        Assert.Equal({1080D, 780D, 830D}, Dias.Select(Function(D) D.Saldo))
        Assert.Equal({"Cartão"}, Dias(2).Contas.Select(Function(C) C.Tipo))
    End Sub

    <Fact>
    Public Sub Vendas_Aproximadas_Nos_Dias_Trabalhados_Sem_Os_Feriados_Ocultos()
        Dim Fluxo As New Classe_Fluxo_Caixa_Relatorio With {.Data_Inicial = #1/9/2026#, .Data_Final = #1/12/2026#, .Valor_Aproximado = 200D,
                                                           .Trabalha_Sabados = True, .Ocultar_Feriados = True}

        Dim Dias = Fluxo.Montar_Fluxo(New Financeiro_Contas() {}, {#1/12/2026#})

        Assert.Equal({#1/9/2026#, #1/10/2026#}, Dias.Select(Function(D) D.Data))
        Assert.Equal({200D, 400D}, Dias.Select(Function(D) D.Saldo))
        Assert.Equal("Vendas aproximadas", Dias(0).Contas.Single().Descricao)
    End Sub

    <Fact>
    Public Sub Opcoes_Corporate_Recusadas_Fora_Da_Versao_Corporate()
        Dim Corporate = Ambiente.Seguranca.Habilita_Corporate
        Try
            Ambiente.Seguranca.Habilita_Corporate = False
            Dim Fluxo As New Classe_Fluxo_Caixa_Relatorio With {.Valor_Aproximado = 10D}
            Assert.Equal("Valor aproximado vendas", Assert.Throws(Of Campo_Corporate)(Sub() Fluxo.Validar()).Nome_Campo)
            Fluxo.Valor_Aproximado = 0D
            Fluxo.Ocultar_Feriados = True
            Assert.Equal("Ocultar Feriados", Assert.Throws(Of Campo_Corporate)(Sub() Fluxo.Validar()).Nome_Campo)
        Finally
            Ambiente.Seguranca.Habilita_Corporate = Corporate
        End Try
    End Sub

End Class
