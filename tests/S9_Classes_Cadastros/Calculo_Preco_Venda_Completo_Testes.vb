Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Calculo_Preco_Venda_Completo_Testes

    <Fact>
    Public Sub Preco_integral_sai_do_assistente_de_custo_sobre_o_custo_com_impostos_e_arredonda()
        Dim Assistente As New Prod_Serv_Assis_Custo With {.Compra_Preco_Lista = 100D, .Compra_Desconto_Percentual = 10D, .Compra_IPI_Percentual = 10D,
                                                          .Venda_ICMS_Percentual = 18D, .Lucro_Percentual = 30D}
        Dim Linha As New Linha_Calculo_Preco_Venda_Completo With {.Preco_Custo_Lista_Anterior = 100D, .Preco_Venda_Anterior = 150D}
        Dim Filtro As New Classe_Calculo_Preco_Venda_Completo_Filtro With {.Valor_Arredondar_Tabela_Preco = 0.05D}

        Classe_Calculo_Preco_Venda_Completo.Calcular_Linha(Linha, Assistente, 0D, Filtro)

        Assert.Equal(90D, Linha.Preco_Custo_Atual)
        Assert.Equal(99D, Linha.Preco_Custo_Atual_Calculado)
        Assert.Equal(34D, Linha.Lucro_Anterior_Percentual)
        Assert.Equal(190.4D, Linha.Preco_Venda_Atual)
        Assert.Equal(92.32D, Linha.Margem_Percentual)
        Assert.Equal(Linha_Calculo_Preco_Venda_Completo.Ajuste_Integral, Linha.Tipo_Ajuste)
        Assert.True(Linha.Alterar)
    End Sub

    <Fact>
    Public Sub Nota_com_produto_em_estoque_ajusta_pela_media_ponderada_e_sem_estoque_integral()
        Dim Filtro As New Classe_Calculo_Preco_Venda_Completo_Filtro
        Dim Linha As New Linha_Calculo_Preco_Venda_Completo With {.Preco_Custo_Avulso_Anterior = 10D, .Preco_Custo_Avulso_Atual = 12D,
                                                                   .Quantidade_Nota = 10D, .Estoque_Anterior = 30D, .Preco_Venda_Anterior = 15D}
        Classe_Calculo_Preco_Venda_Completo.Calcular_Linha(Linha, Nothing, 50D, Filtro)
        Assert.Equal(15.75D, Linha.Preco_Venda_Atual)
        Assert.Equal(Linha_Calculo_Preco_Venda_Completo.Ajuste_Parcial, Linha.Tipo_Ajuste)

        Linha.Estoque_Anterior = 0D
        Classe_Calculo_Preco_Venda_Completo.Calcular_Linha(Linha, Nothing, 50D, Filtro)
        Assert.Equal(18D, Linha.Preco_Venda_Atual)
        Assert.Equal(Linha_Calculo_Preco_Venda_Completo.Ajuste_Integral, Linha.Tipo_Ajuste)
    End Sub

    <Fact>
    Public Sub Produto_sem_custo_fica_com_o_preco_da_tabela_sem_ser_marcado()
        Dim Linha As New Linha_Calculo_Preco_Venda_Completo With {.Preco_Venda_Anterior = 20D}
        Classe_Calculo_Preco_Venda_Completo.Calcular_Linha(Linha, Nothing, 100D, New Classe_Calculo_Preco_Venda_Completo_Filtro With {.Valor_Arredondar_Tabela_Preco = 0.1D})
        Assert.Equal(20D, Linha.Preco_Venda_Atual)
        Assert.False(Linha.Alterar)
    End Sub

    <Fact>
    Public Sub Ajuste_sem_tabela_de_destino_avisa_o_erro_sem_gravar()
        Dim Controlador As New Classe_Calculo_Preco_Venda_Completo
        Dim Resultado As Tuple(Of Long, Exception) = Nothing
        AddHandler Controlador.Ajustou_Custos, Sub(Qtde, Erro) Resultado = Tuple.Create(Qtde, Erro)

        Controlador.Ajustar_Precos(True)

        Assert.Equal(0L, Resultado.Item1)
        Assert.IsType(Of S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco)(Resultado.Item2)
    End Sub

End Class
