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

End Class
