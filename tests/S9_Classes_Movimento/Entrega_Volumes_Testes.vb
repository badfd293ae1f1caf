Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Entrega_Volumes_Testes

    <Fact>
    Public Sub Volume_Pede_Quantidade_E_Peso_Liquido_Ate_O_Bruto()
        Classe_Entrega_Volumes.Validar(New Movimento_Entrega_Volumes With {.Quantidade = 2, .Peso_Bruto = 10, .Peso_Liquido = 9})
        Assert.Equal("Quantidade", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Entrega_Volumes.Validar(New Movimento_Entrega_Volumes)).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Entrega_Volumes.Validar(New Movimento_Entrega_Volumes With {.Quantidade = 1, .Peso_Bruto = 5, .Peso_Liquido = 6}))
    End Sub

    <Fact>
    Public Sub Lacre_Pede_Numero_Que_O_Volume_Ainda_Nao_Tem()
        Dim Existente As New Movimento_Entrega_Volumes_Lacres With {.Ordem = 7, .Numero_Lacre = "A10"}
        Classe_Entrega_Lacres.Validar(New Movimento_Entrega_Volumes_Lacres With {.Numero_Lacre = "A11"}, {Existente})
        Classe_Entrega_Lacres.Validar(Existente, {Existente})
        Assert.Equal("N° do Lacre", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Entrega_Lacres.Validar(New Movimento_Entrega_Volumes_Lacres, {Existente})).Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Entrega_Lacres.Validar(New Movimento_Entrega_Volumes_Lacres With {.Numero_Lacre = " a10 "}, {Existente}))
    End Sub

    ''' <summary>A new volume of 3, read again by its key (0) as the screen does when its seals' screen closes, stays to be written.</summary>
    <Fact>
    Public Sub Volume_Novo_Lido_De_Novo_Fica_Para_Gravar()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Volumes As New Classe_Entrega_Volumes
                Volumes.Nova_Linha()
                Volumes.Linha.Quantidade = 3
                Volumes.Acha1(Volumes.Linha.Ordem)
                Assert.Equal(3, Volumes.Linha.Quantidade)
            End Sub)
    End Sub

    ''' <summary>A seal given to a new volume (under its key 0) is written under the volume when the volume is.</summary>
    <Fact>
    Public Sub Lacre_Do_Volume_Novo_Fica_Com_O_Volume_Gravado()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Volumes As New Classe_Entrega_Volumes
                Volumes.Nova_Linha()
                Volumes.Linha.Quantidade = 3
                Volumes.Gravar_Linha()
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Movimento_Entrega_Volumes_Lacres", {New Movimento_Entrega_Volumes_Lacres With {.Ordem = 4, .Numero_Lacre = "L-002"}}}})
        Assert.Equal(Servidor.Inserida("Movimento_Entrega_Volumes")("Ordem"), Servidor.Atualizada("Movimento_Entrega_Volumes_Lacres")("@0"))
    End Sub

End Class
