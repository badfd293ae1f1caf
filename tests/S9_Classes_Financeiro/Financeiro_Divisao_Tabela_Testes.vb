Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Financeiro_Divisao_Tabela_Testes

    Private Shared Function Parcela(Numero As Integer, Tipo As String, Intervalo As Integer, Percentual As Decimal) As View_Configuracoes_Tabelas_Divisao
        Return New View_Configuracoes_Tabelas_Divisao With {.Numero_Parcela = Numero, .Tipo_Intervalo = Tipo, .Qtde_Intervalo = Intervalo, .Percentual_Sobre_Total = Percentual}
    End Function

    <Fact>
    Public Sub Valor_Dividido_Pelo_Plano_Da_Tabela_Em_Partes_E_Vencimentos()
        Dim Parcelamento As New Classe_Formas_Recebimento_Pagamento_Parcela_v2(Pagar_Receber.Receber) With {.Valor = 100D, .Data_Inicial = New Date(2026, 1, 31)}
        Dim Plano = {Parcela(3, "M", 1, 33.33D), Parcela(1, "V", 0, 33.33D), Parcela(2, "D", 30, 33.34D)}

        Dim Geradas = Parcelamento.Dividir_Pelo_Plano(Plano, Tipos_Conta.Carteira)

        Assert.Equal({33.33D, 33.34D, 33.33D}, Geradas.Select(Function(P) P.Valor).ToArray())
        Assert.Equal({New Date(2026, 1, 31), New Date(2026, 3, 2), New Date(2026, 4, 2)}, Geradas.Select(Function(P) P.Data_Vencimento.Value).ToArray())
        Assert.Equal(100D, Parcelamento.Total)

        Dim Sem_Plano As New Classe_Formas_Recebimento_Pagamento_Parcela_v2(Pagar_Receber.Receber) With {.Valor = 10D}
        Assert.Throws(Of Campo_Incorreto)(Sub() Sem_Plano.Dividir_Pelo_Plano({}, Tipos_Conta.Carteira))
    End Sub

End Class
