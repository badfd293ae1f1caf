Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Exportacao_Testes

    <Fact>
    Public Sub Exportacao_Pede_Drawback_Ou_Registro_Chave_De_44_Digitos_E_Quantidade()
        Dim Chave = New String("1"c, 44)
        Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Ato_Concessao = "20230001"})
        Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = Chave, .Quantidade_Exportada = 2})

        Assert.Equal("Drawback", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao)).Nome_Campo)
        Assert.Equal("Número", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Chave_NFe = Chave, .Quantidade_Exportada = 2})).Nome_Campo)
        Assert.Equal("Chave da NF-e", Assert.Throws(Of Campo_Incorreto)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = "123", .Quantidade_Exportada = 2})).Nome_Campo)
        Assert.Equal("Qtde. Exportada", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Prod_Serv_Exportacao.Validar(New Movimento_Prod_Serv_Exportacao With {.Numero_Registro_Exportacao = "123", .Chave_NFe = Chave})).Nome_Campo)
    End Sub

    ''' <summary>The export place and state typed where the sale's export information binds them are written with the sale.</summary>
    <Fact>
    Public Sub Local_E_Estado_Da_Exportacao_Sao_Gravados_Com_A_Venda()
        Const Painel = "UC_Informacoes_Exportacao_Geral"
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Venda As New Classe_Movimento_Saida_Tela_Saida
                Venda.Nova_Linha()
                Campos_Ligados_Testes.Escrever(Venda, Campos_Ligados_Testes.Caminho(Painel, "Local_Despacho", "Text"), "Porto de Santos")
                Campos_Ligados_Testes.Escrever(Venda, Campos_Ligados_Testes.Caminho(Painel, "Local", "Text"), "Santos")
                Campos_Ligados_Testes.Escrever(Venda, Campos_Ligados_Testes.Caminho(Painel, "Estado", "SelectedValue"), "SP")
                Venda.Gravar()
            End Sub)
        Dim Movimento = Servidor.Inserida("Movimento")
        Assert.Equal({"Porto de Santos", "Santos", "SP"}, {Movimento("Local_Despacho"), Movimento("Local_Exportacao"), Movimento("UF_Exportacao")})
    End Sub

End Class
