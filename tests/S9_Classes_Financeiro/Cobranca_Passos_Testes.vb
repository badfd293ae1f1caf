Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports Xunit

Public Class Cobranca_Passos_Testes

    <Fact>
    Public Sub Passo_Configurado_Abre_O_Painel_Do_Seu_Tipo()
        Assert.Equal(Passos_Cobranca.Impressao_Extrato, Classe_Cobranca_Manutencao.Codigo_Tipo_Tela("R").Ler_Item(Of Passos_Cobranca))
        Assert.Equal(Passos_Cobranca.Email, Classe_Cobranca_Manutencao.Codigo_Tipo_Tela("E").Ler_Item(Of Passos_Cobranca))
        Assert.Equal(Passos_Cobranca.Ligacao_Telefonica, Classe_Cobranca_Manutencao.Codigo_Tipo_Tela("L").Ler_Item(Of Passos_Cobranca))
    End Sub

End Class
