Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class A_Fazer_Testes

    <Fact>
    Public Sub Item_A_Fazer_Sem_Area_Nao_E_Gravado()
        Dim A_Fazer As New Classe_A_Fazer With {.Linha = New A_Fazer With {.Titulo = "Ligar para o banco"}}

        Assert.Equal("Área", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() A_Fazer.Gravar_Linha()).Nome_Campo)
    End Sub

    ''' <summary>The screen opens item 2 with item 1 on screen and reads Linha right after Carregar, not awaiting it.</summary>
    <Fact>
    Public Sub Item_Aberto_Com_Outro_Na_Tela_Esta_Na_Linha_Quando_Carregar_Volta()
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim A_Fazer As New Classe_A_Fazer With {.Linha = New A_Fazer With {.Ordem = 1}}
                                                 A_Fazer.Carregar(2)
                                                 Assert.Equal(2, A_Fazer.Linha.Ordem)
                                             End Sub, New Dictionary(Of String, IEnumerable) From {{"A_Fazer", {New A_Fazer With {.Ordem = 2, .Titulo = "Dois"}}}})
    End Sub

End Class
