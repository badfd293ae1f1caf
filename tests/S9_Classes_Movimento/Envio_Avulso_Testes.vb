Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Envio_Avulso_Testes

    <Fact>
    Public Sub Dados_De_Envio_Exigem_Data_Modo_E_Numero()
        Dim Controlador As New Classe_Envio_Avulso
        Dim Venda As New Movimento_Envio_Avulso With {.Sequencia = 12, .Modo_Envio = "Correios", .Numero_Envio = "BR123"}
        Assert.Equal("Data de Envio", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Atualizar_Dados_Envio_Saida(Venda)).Nome_Campo)

        Controlador.Linha = New Envio_Avulso With {.Destinatario = "Ana", .Data_Envio = Date.Today, .Numero_Envio = "BR124"}
        Assert.Equal("Modo de Envio", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Gravar_Linha()).Nome_Campo)
    End Sub

End Class
