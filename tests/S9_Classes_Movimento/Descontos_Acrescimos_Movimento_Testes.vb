Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Descontos_Acrescimos_Movimento_Testes

    <Fact>
    Public Sub Percentual_E_Valor_Dao_Um_Ao_Outro_E_O_Novo_Total()
        Dim Desconto As New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 200D}
        Desconto.Novo_Desc_Acr_Percentual_Prod = 10D
        Assert.Equal(20D, Desconto.Novo_Desc_Acr_Valor_Prod)
        Assert.Equal(180D, Desconto.Novo_Preco_Total_Prod)
        Desconto.Novo_Desc_Acr_Valor_Prod = 50D
        Assert.Equal(25D, Desconto.Novo_Desc_Acr_Percentual_Prod)
        Assert.Equal(25D, Desconto.Desconto_Porc_Novo)

        Dim Acrescimo As New Classe_Novos_Descontos_Acrescimos_Movimento(True) With {.Preco_Total_Serv_Original = 200D}
        Acrescimo.Novo_Desc_Acr_Percentual_Serv = 10D
        Assert.Equal(220D, Acrescimo.Novo_Preco_Total_Serv)
        Assert.Equal(10D, Acrescimo.Acrescimo_Porc_Novo)
    End Sub

    <Fact>
    Public Sub Desconto_Acima_De_100_Ou_Do_Total_E_Recusado()
        Dim Desconto As New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Geral_Original = 100D}
        Dim Erro = Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Percentual_Geral = 101D)
        Assert.Equal("Desconto Incorreto Geral", Erro.Nome_Campo)
        Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Valor_Geral = 150D)
        Assert.Throws(Of Campo_Incorreto)(Sub() Desconto.Novo_Desc_Acr_Percentual_Geral = -1D)
    End Sub

    ''' <summary>
    ''' The discount typed on the release panel (where its boxes bind) is what the employee releases, up to his own maximum:
    ''' 5 % of products by one whose limit is 20 % gives 5 %, services left blank keep their limit, and 30 % is refused under
    ''' the name by which the panel marks its products box.
    ''' </summary>
    <Fact>
    Public Sub Desconto_Liberado_E_O_Digitado_Ate_O_Limite_Do_Funcionario()
        Const Painel = "UC_Movimento_Descontos_Acrescimos_Adm"
        Dim Gerente As New S9_Classe_Dados.Funcionarios With {.Ordem = 9, .Codigo = "9", .Apelido = "Gerente", .Desconto_Maximo = 20D, .Desconto_Maximo_Serv = 10D,
                                                             .Senha = JaltaRio_Funcoes.Extensoes_Criptografia_Shop8.Criptografa_Texto2("123")}
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Liberacao As New Classe_Liberar_Limite_Desconto_Acrescimo_Movimento With {.Valor_Desconto_Liberado_Serv = 3D, .Senha_Funcionario = "123"}
                Liberacao.Detalhe_Funcionario.Valor_Chave = "9"
                Dim Desconto_Produtos = Campos_Ligados_Testes.Caminho(Painel, "Desconto_Prod", "Valor")
                Campos_Ligados_Testes.Escrever(Liberacao, Desconto_Produtos, 5D)
                Liberacao.Validar_Liberacao_Desconto()
                Assert.Equal({5D, 3D}, {Liberacao.Novo_Valor_Desconto_Liberado_Prod, Liberacao.Novo_Valor_Desconto_Liberado_Serv})

                Campos_Ligados_Testes.Escrever(Liberacao, Desconto_Produtos, 30D)
                Dim Recusa = Assert.Throws(Of Campo_Incorreto)(Sub() Liberacao.Validar_Liberacao_Desconto())
                Assert.Contains("Case """ & Recusa.Nome_Campo & """", Campos_Ligados_Testes.Fonte(Painel & ".xaml.vb"))
            End Sub, New Dictionary(Of String, IEnumerable) From {{"Funcionarios", {Gerente}}})
    End Sub

End Class
