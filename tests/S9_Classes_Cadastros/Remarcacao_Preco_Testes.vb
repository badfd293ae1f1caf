Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Remarcacao_Preco_Testes

    <Fact>
    Public Sub A_regra_aumenta_por_percentual_arredondando_e_diminui_por_valor_sem_passar_de_zero()
        Dim Aumento As New View_Remarcacao_Precos_Regras With {.Aum_Dim = 0, .Perc_Val = 0, .Valor = 12.5D, .Arredonda_Valor = 2}
        Assert.Equal(11.25D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Aumento, 10D))
        Assert.Equal(1.13D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Aumento, 1D))

        Dim Desconto As New View_Remarcacao_Precos_Regras With {.Aum_Dim = 1, .Perc_Val = 1, .Valor = 3D, .Arredonda_Valor = 0}
        Assert.Equal(7D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Desconto, 9.6D))
        Assert.Equal(0D, Classe_Remarcacao_Preco_Regra.Calcular_Preco(Desconto, 2D))
    End Sub

    <Fact>
    Public Sub Copia_Oferecida_Depois_De_Gravar_Guarda_Os_Precos_De_Antes()
        Dim Pasta = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        Dim Arquivo As String = Nothing
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(Sub()
                                                                Dim Revisao As New Classe_Remarcacao_Preco_Lista_Produtos(New Classe_Remarcacao_Preco)
                                                                Revisao.Lista_Regras.Add(New View_Remarcacao_Precos_Regras With {.Ordem_Tabela_Destino = 2})
                                                                Revisao.Lista_Produtos.Add(New View_Prod_Serv_Remarcacao_Precos With {.Ordem = 9, .Codigo_Prod_Serv = "R2", .Remarcar = True, .Preco_Atual = 2.5D, .Preco_Novo = 1.8D})
                                                                Assert.Equal(1, Revisao.Gravar_Lista_Produtos())
                                                                Arquivo = Revisao.Gravar_XML(Pasta)
                                                            End Sub)
        Try
            Assert.Equal(1.8D, Servidor.Inserida("Prod_Serv_Precos")("Preco"))
            Assert.Equal("2.5", Xml.Linq.XDocument.Load(Arquivo).Root.Element("Produto").Attribute("Preco").Value)
        Finally
            IO.Directory.Delete(Pasta, True)
        End Try
    End Sub

End Class
