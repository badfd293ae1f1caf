Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Configuracoes_Fontes_Testes

    <Fact>
    Public Sub Fontes_Exigem_Impressora_Tipo_E_A_Fonte_Unica_Ou_A_De_Cada_Estilo_Com_Tamanho()
        Dim Unica As New Configuracoes_Fontes_Impressao With {.Impressora = "Epson", .Tipo = "Ticket", .Fonte_Unica = True, .Fonte = "Arial"}
        Assert.Equal("Fonte_Tamanho", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Fontes.Validar(Unica)).Nome_Campo)
        Unica.Fonte_Tamanho = 10
        Classe_Configuracoes_Fontes.Validar(Unica)
        Unica.Impressora = ""
        Assert.Equal("Modelo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Fontes.Validar(Unica)).Nome_Campo)

        Dim Separadas As New Configuracoes_Fontes_Impressao With {.Impressora = "Epson", .Tipo = "Ticket", .Fonte = "Arial", .Fonte_Tamanho = 10,
            .Normal = "Arial", .Normal_Tamanho = 10, .Negrito = "Arial", .Negrito_Tamanho = 10, .Condensada = "Arial", .Condensada_Tamanho = 8}
        Assert.Equal("Título 1", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Fontes.Validar(Separadas)).Nome_Campo)
        Separadas.Titulo1 = "Arial" : Separadas.Titulo2 = "Arial" : Separadas.Extra1 = "Arial" : Separadas.Extra2 = "Arial"
        Separadas.Titulo1_Tamanho = 14 : Separadas.Titulo2_Tamanho = 12 : Separadas.Extra1_Tamanho = 9
        Assert.Equal("Extra2_Tamanho", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Fontes.Validar(Separadas)).Nome_Campo)
    End Sub

End Class
