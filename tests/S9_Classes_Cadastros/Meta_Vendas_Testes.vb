Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Meta_Vendas_Testes

    ''' <summary>Two goals in a row, the second after Novo, are each saved with the current branch.</summary>
    <Fact>
    Public Sub Duas_Metas_Seguidas_Sao_Gravadas_Com_A_Filial_Atual()
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Metas As New Classe_Meta_Vendas
                For Each Mes In {1, 2}
                    Metas.Nova_Linha()
                    Metas.Linha.Descricao = "Meta " & Mes
                    Metas.Periodo_Inicio = New Date(2026, Mes, 1)
                    Metas.Periodo_Fim = New Date(2026, Mes, 28)
                    Metas.Gravar_Linha()
                    Assert.Equal(3, Metas.Linha.Ordem_Filial)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub Reajuste_das_metas_aumenta_ou_diminui_pelo_percentual_e_exige_tipo_e_percentual()
        Dim Editar As New Classe_Meta_Vendas_Editar With {.Tipo_Alteracao = Classe_Meta_Vendas_Editar.Aumentar, .Valor_Alteracao = 10}
        Assert.Equal(1100D, Editar.Reajustar(1000D))
        Editar.Tipo_Alteracao = Classe_Meta_Vendas_Editar.Diminuir
        Editar.Valor_Alteracao = 12.5D
        Assert.Equal(875.01D, Editar.Reajustar(1000.01D))

        Editar.Valor_Alteracao = 100
        Assert.Equal("Reajuste", Assert.Throws(Of Campo_Incorreto)(Sub() Editar.Validar()).Nome_Campo)
        Editar.Tipo_Alteracao = ""
        Assert.Equal("Alteração", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Editar.Validar()).Nome_Campo)
    End Sub

    <Fact>
    Public Sub Periodos_de_metas_da_filial_nao_podem_se_cruzar()
        Assert.True(Classe_Meta_Vendas.Periodos_Cruzam(#1/1/2026#, #1/31/2026#, #1/31/2026#, #2/28/2026#))
        Assert.False(Classe_Meta_Vendas.Periodos_Cruzam(#1/1/2026#, #1/31/2026#, #2/1/2026#, #2/28/2026#))
    End Sub

End Class
