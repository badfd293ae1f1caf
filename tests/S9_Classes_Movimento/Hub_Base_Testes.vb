Imports S9_Classes
Imports Xunit

Public Class Hub_Base_Testes

    <Fact>
    Public Sub Desconto_Rateado_Pelos_Itens_Na_Proporcao_Fecha_O_Valor()
        Dim Partes = Classe_Movimento_Descontos_Sobre_Itens.Ratear({100D, 200D, 0.01D}, 10D)
        Assert.Equal({3.33D, 6.67D, 0D}, Partes.ToArray())
        Assert.Equal(10D, Partes.Sum())
        Assert.Equal({0D, 0D}, Classe_Movimento_Descontos_Sobre_Itens.Ratear({0D, 0D}, 10D).ToArray())
    End Sub

    <Fact>
    Public Sub Comissao_Cai_Na_Proporcao_Do_Total()
        Assert.Equal(4.5D, Classe_Movimento.Comissao_Proporcional(5D, 100D, 90D))
        Assert.Equal(5D, Classe_Movimento.Comissao_Proporcional(5D, 100D, 110D))
    End Sub

    <Fact>
    Public Sub Novo_Desconto_Ou_Acrescimo_Vai_Para_Os_Campos_Do_Seu_Tipo()
        Dim Desconto As New Classe_Novos_Descontos_Acrescimos_Movimento(False) With {.Preco_Total_Prod_Original = 200D}
        Desconto.Novo_Desc_Acr_Percentual_Prod = 10D
        Dim Movimento As New S9_Classe_Dados.Movimento
        Classe_Movimento.Aplicar_Desconto_Acrescimo(Movimento, Desconto)
        Assert.Equal(20D, Movimento.Desconto_Total_Prod)
        Assert.Equal(0D, Movimento.Acrescimo_Total_Prod)

        Dim Acrescimo As New Classe_Novos_Descontos_Acrescimos_Movimento(True) With {.Preco_Total_Serv_Original = 50D}
        Acrescimo.Novo_Desc_Acr_Valor_Serv = 5D
        Classe_Movimento.Aplicar_Desconto_Acrescimo(Movimento, Acrescimo)
        Assert.Equal(5D, Movimento.Acrescimo_Total_Serv)
        Assert.Equal(10D, Movimento.Acrescimo_Total_Serv_Percentual)
    End Sub

    <Fact>
    Public Sub Documento_Fiscal_Lido_Pelo_Modelo_Do_Seu_Tipo()
        Assert.Equal("2D", Classe_Movimento_Documentos_Fiscais.Modelo_De(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.Cupom_Fiscal))
        Assert.Equal("65", Classe_Movimento_Documentos_Fiscais.Modelo_De(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFCe))
        Assert.Equal("55", Classe_Movimento_Documentos_Fiscais.Modelo_De(S9_Ambiente.Enumerador.Movimento.Identificacao_Documento.NFe))
    End Sub


End Class
