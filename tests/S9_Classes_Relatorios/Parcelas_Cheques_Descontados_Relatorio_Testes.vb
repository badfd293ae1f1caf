Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Parcelas_Cheques_Descontados_Relatorio_Testes

    <Fact>
    Public Sub Custodia_Le_So_Cheques_Em_Custodia_E_Descontados_Le_Os_Descontados()
        Assert.Equal({Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.EM_CUSTODIA)},
                     Classe_Parcelas_Cheques_Descontados_Relatorio.Situacoes(True))
        Assert.Equal({Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Aberto_Descontado), Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.DESCONTADO)},
                     Classe_Parcelas_Cheques_Descontados_Relatorio.Situacoes(False))
    End Sub

    ''' <summary>A batch's bordereau reads the cheques sent in it (their keys), not every cheque in custody of the branch in their period.</summary>
    <Fact>
    Public Sub Bordero_Do_Lote_Le_So_Os_Cheques_Enviados()
        Dim Lidos = Consultas_Traduzidas_Testes.Comandos(
            Sub()
                Dim Relatorio As New Classe_Parcelas_Cheques_Descontados_Relatorio(True) With {.Tipo = 1, .Data_De = 1, .Data_Inicial = #1/10/2027#, .Data_Final = #1/20/2027#}
                Relatorio.Pesquisar_Parcelas_Cheques({203, 204})
            End Sub)
        Assert.Contains(Lidos, Function(C) C.Contains("[Financeiro_Contas]") AndAlso C.Contains(" IN (203, 204)"))
    End Sub

End Class
