Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Romaneio_Testes

    <Fact>
    Public Sub Romaneio_Pede_Periodo_Ou_Sequencias_Menos_Quando_So_O_Frete_E_Escolhido()
        Dim Romaneio As New Classe_Romaneio_Relatorio
        Assert.Equal("Data Inicial", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Romaneio.Validar()).Nome_Campo)

        Romaneio.Sequencia_Inicial = 10
        Assert.Equal("Sequencia Final", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Romaneio.Validar()).Nome_Campo)
        Romaneio.Sequencia_Final = 20
        Romaneio.Validar()

        Dim Da_Entrega As New Classe_Romaneio_Relatorio
        Da_Entrega.Detalhe_Frete.Desabilita_Buscas = True
        Da_Entrega.Detalhe_Frete.Valor_Salvar = 7
        Da_Entrega.Validar()
    End Sub

End Class
