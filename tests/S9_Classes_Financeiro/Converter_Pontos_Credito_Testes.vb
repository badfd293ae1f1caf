Imports S9_Classes.ViewModel.Tela_Converter_Pontos_Credito
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Converter_Pontos_Credito_Testes

    <Fact>
    Public Sub Pontos_Viram_Reais_Pela_Configuracao_Sem_Passar_Do_Saldo()
        Assert.Equal(15D, Tela_Converter_Pontos_CreditoViewModel.Valor_Credito(1500D, 2000D, 100D))
        Assert.Equal(0.33D, Tela_Converter_Pontos_CreditoViewModel.Valor_Credito(1D, 1D, 3D))

        Assert.Equal("Pontos a converter", Assert.Throws(Of Campo_Incorreto)(Function() Tela_Converter_Pontos_CreditoViewModel.Valor_Credito(2001D, 2000D, 100D)).Nome_Campo)
        Assert.Equal("Pontos a converter", Assert.Throws(Of Campo_Obrigatorio_Branco)(Function() Tela_Converter_Pontos_CreditoViewModel.Valor_Credito(0D, 2000D, 100D)).Nome_Campo)
        Assert.Throws(Of Exception)(Function() Tela_Converter_Pontos_CreditoViewModel.Valor_Credito(100D, 2000D, 0D))
    End Sub

End Class
