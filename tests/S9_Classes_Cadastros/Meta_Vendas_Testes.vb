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

    ''' <summary>The employee goal of 502, opened, with a code typed that finds nobody (999) is refused on "Funcionário" and not written.</summary>
    <Fact>
    Public Sub Meta_Do_Funcionario_Com_Codigo_Que_Nao_Existe_E_Recusada()
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Metas As New Classe_Meta_Funcionarios
                Metas.Acha1(Function(M) M.Ordem = 7)
                Metas.Detalhe_Funcionario.Valor_Chave = "999"
                Assert.Equal("Funcionário", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Metas.Gravar_Linha()).Nome_Campo)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"View_Meta_Funcionarios", {New S9_Classe_Dados.View_Meta_Funcionarios With {.Ordem = 7, .Ordem_Meta = 1, .Ordem_Funcionario = 3, .Codigo = "502", .Meta = 1000D}}}})
        Assert.DoesNotContain(Gravacao.Comandos, Function(C) C.StartsWith("UPDATE"))
    End Sub

    ''' <summary>Two goals on one screen, two employee goals added to each: each shows at once in its goal's list, and +10 % chosen in the "Editar todas" panel writes it raised.</summary>
    <Fact>
    Public Sub Metas_Dos_Funcionarios_Adicionadas_Aparecem_Na_Lista_Da_Meta_E_Sao_Reajustadas()
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Metas As New Classe_Meta_Vendas
                Dim Funcionarios = Metas.Controlador_Meta_Funcionario
                ' "Editar todas": the panel's change and percentage boxes, bound on the goal screen that holds the controller.
                Dim Tela = New With {.Controlador = Metas}
                Dim Painel = Function(Caixa As String, Atributo As String) Campos_Ligados_Testes.Caminho("UC_Meta_Vendas_Editar_Metas", Caixa, Atributo)
                For Each Mes In {3, 4}
                    Metas.Nova_Linha()
                    Assert.Empty(Funcionarios.Lista_Sync)
                    Metas.Linha.Descricao = "Meta " & Mes
                    Metas.Periodo_Inicio = New Date(2025, Mes, 1)
                    Metas.Periodo_Fim = New Date(2025, Mes, 28)
                    Metas.Gravar_Linha()
                    For Each Vendedor In {(1, 5000D), (2, 3000D)}
                        Funcionarios.Nova_Linha(Metas.Linha.Ordem)
                        Funcionarios.Detalhe_Funcionario.Desabilita_Buscas = True
                        Funcionarios.Detalhe_Funcionario.Valor_Salvar = Vendedor.Item1
                        Funcionarios.Detalhe_Funcionario.Valor_Chave = "VEND" & Vendedor.Item1
                        Funcionarios.Detalhe_Funcionario.Desabilita_Buscas = False
                        Funcionarios.Linha.Meta = Vendedor.Item2
                        Funcionarios.Gravar_Linha()
                    Next
                    Assert.Equal({"Aumentar", "Diminuir"}, CType(Campos_Ligados_Testes.Ler(Tela, Painel("Meta_Editar_Metas", "ItemsSource")), String()))
                    Campos_Ligados_Testes.Escrever(Tela, Painel("Meta_Editar_Metas", "SelectedValue"), "Aumentar")
                    Campos_Ligados_Testes.Escrever(Tela, Painel("Perc_Meta", "Valor"), 10)
                    Metas.Reajustar_ValorMeta()
                    Assert.Equal({"VEND1 5500", "VEND2 3300"}, Funcionarios.Lista_Sync.Cast(Of S9_Classe_Dados.View_Meta_Funcionarios)().Select(Function(M) M.Codigo & " " & M.Meta.ToString("0")))
                Next
            End Sub)
        Assert.Equal(4, Gravacao.Comandos.Where(Function(C) C.StartsWith("INSERT [dbo].[View_Meta_Funcionarios]")).Count())
        Assert.Equal(4, Gravacao.Comandos.Where(Function(C) C.StartsWith("UPDATE [dbo].[View_Meta_Funcionarios]")).Count())
        Assert.Equal(5500D, Gravacao.Atualizada("View_Meta_Funcionarios").Values.OfType(Of Decimal)().Single())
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
