Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class ProdServ_Estoque_Inicial_Testes

    <Fact>
    Public Sub Linha_de_estoque_inicial_pede_serie_unica_lote_e_quantidade_conforme_o_tipo()
        Dim Lista As New List(Of Classe_ProdServ_Estoque_Inicial_Tipos) From {New Classe_ProdServ_Estoque_Inicial_Tipos With {.Serie = "AB1", .Quantidade = 1}}

        Assert.Equal("Série", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Estoque_Inicial.Validar_Linha(New Classe_ProdServ_Estoque_Inicial_Tipos With {.Quantidade = 1}, "S", Lista)).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_ProdServ_Estoque_Inicial.Validar_Linha(New Classe_ProdServ_Estoque_Inicial_Tipos With {.Serie = " ab1 "}, "S", Lista))
        Dim Nova As New Classe_ProdServ_Estoque_Inicial_Tipos With {.Serie = " XY9 ", .Quantidade = 5}
        Classe_ProdServ_Estoque_Inicial.Validar_Linha(Nova, "S", Lista)
        Assert.Equal("XY9", Nova.Serie)
        Assert.Equal(1D, Nova.Quantidade)

        Assert.Equal("Lote", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Estoque_Inicial.Validar_Linha(New Classe_ProdServ_Estoque_Inicial_Tipos With {.Quantidade = 3}, "L", Lista)).Nome_Campo)
        Assert.Equal("Estoque", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_ProdServ_Estoque_Inicial.Validar_Linha(New Classe_ProdServ_Estoque_Inicial_Tipos With {.Quantidade = 0}, "", Lista)).Nome_Campo)
    End Sub

End Class
