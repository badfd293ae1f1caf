Imports S9_Classes
Imports Xunit

Public Class Cobranca_Relatorio_Testes

    <Fact>
    Public Sub Passo_Concluido_So_Entre_Os_Concluidos_E_Pendente_So_Entre_Os_Pendentes()
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(True, Classe_Cobranca_Relatorio.Situacoes.Concluidos))
        Assert.False(Classe_Cobranca_Relatorio.Na_Situacao(True, Classe_Cobranca_Relatorio.Situacoes.Pendentes))
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(False, Classe_Cobranca_Relatorio.Situacoes.Pendentes))
        Assert.True(Classe_Cobranca_Relatorio.Na_Situacao(False, Classe_Cobranca_Relatorio.Situacoes.Todos))
    End Sub

End Class
