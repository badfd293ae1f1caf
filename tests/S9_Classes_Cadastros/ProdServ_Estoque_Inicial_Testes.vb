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

    ''' <summary>
    ''' The initial stock of a lot is an effected entry with its search row (under the movement's key, as every movement's
    ''' save writes it, which the searches and the products without movement report join) and an item naming the lot
    ''' registered, which the lot searches (View_Prod_Serv_Lotes) and the lot stock join on.
    ''' </summary>
    <Fact>
    Public Sub Estoque_inicial_de_lote_tem_linha_de_pesquisa_e_o_lote_no_item()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Inicial As New Classe_ProdServ_Estoque_Inicial With {.Produto = New S9_Classe_Dados.Prod_Serv With {.Ordem = 5, .Tipo = "L"}}
                Inicial.Lista_Tipos.Add(New Classe_ProdServ_Estoque_Inicial_Tipos With {.Lote = "L1", .Quantidade = 3D})
                Inicial.Efetivar_Estoques_Iniciais().Wait()
            End Sub)

        Dim Movimento = Servidor.Inserida("Movimento"), Item = Servidor.Inserida("View_Movimento_Prod_Serv"), Lote = Servidor.Inserida("Prod_Serv_Lote")
        Assert.Equal(Movimento("Ordem"), Servidor.Inserida("View_Movimento_Pesquisa")("Ordem"))
        Dim Lote_Item = Servidor.Inserida("View_Movimento_Prod_Serv_Lote")
        Assert.Equal({Lote("Ordem"), Item("Ordem"), 3D}, {Lote_Item("Ordem_Prod_Serv_Lote"), Lote_Item("Ordem_Movimento_Prod_Serv"), Lote_Item("Estoque_Efetivado")})
    End Sub

End Class
