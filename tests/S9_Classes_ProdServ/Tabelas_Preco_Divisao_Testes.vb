Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Tabelas_Preco_Divisao_Testes

    <Fact>
    Public Sub Parcelas_iguais_dividem_cem_por_cento_com_a_sobra_na_ultima()
        Dim Modelo As New View_Configuracoes_Tabelas_Divisao With {.Qtde_Parcelas = 3, .Tipo_Intervalo_Primeira = "D", .Qtde_Primeira_Parcela = 0, .Tipo_Intervalo_Demais = "M", .Qtde_Intervalo = 1}

        Dim Parcelas = Classe_Configuracoes_Tabelas_Divisao.Parcelas_Iguais(Modelo, 4)

        Assert.Equal({33.33D, 33.33D, 33.34D}, Parcelas.Select(Function(P) P.Percentual_Sobre_Total).ToArray())
        Assert.Equal({"D", "M", "M"}, Parcelas.Select(Function(P) P.Tipo_Intervalo).ToArray())
        Assert.Equal({0, 1, 1}, Parcelas.Select(Function(P) P.Qtde_Intervalo).ToArray())
        Assert.All(Parcelas, Sub(P) Assert.Equal(4, P.Ordem_Configuracao_Tabela))
    End Sub

    <Fact>
    Public Sub Parcela_exige_numero_tipo_intervalo_e_percentual_ate_cem()
        Dim Plano As New List(Of View_Configuracoes_Tabelas_Divisao) From {New View_Configuracoes_Tabelas_Divisao With {.Numero_Parcela = 1, .Percentual_Sobre_Total = 60}}
        Dim Parcela As New View_Configuracoes_Tabelas_Divisao With {.Numero_Parcela = 2, .Tipo_Intervalo = "M", .Qtde_Intervalo = 0, .Percentual_Sobre_Total = 50}

        Assert.Equal("Intervalo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Tabelas_Divisao.Validar_Parcela(Parcela, Plano)).Nome_Campo)
        Parcela.Qtde_Intervalo = 1
        Assert.Equal("Percentual", Assert.Throws(Of Valor_Fora_Limites)(Sub() Classe_Configuracoes_Tabelas_Divisao.Validar_Parcela(Parcela, Plano)).Campo)
        Parcela.Percentual_Sobre_Total = 40
        Classe_Configuracoes_Tabelas_Divisao.Validar_Parcela(Parcela, Plano)
        Parcela.Tipo_Intervalo = ""
        Assert.Equal("Tipo de Intervalo", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Tabelas_Divisao.Validar_Parcela(Parcela, Plano)).Nome_Campo)
    End Sub

    ''' <summary>
    ''' On a price table just written, the plan tab's boxes (their bindings) take installments 1 and 2 of 50 % each, Incluir
    ''' adds each (after setting the table's order on the typed installment, as the screen does) and Gravar writes both with
    ''' the table; a third of 10 % is refused.
    ''' </summary>
    <Fact>
    Public Sub Parcelas_Digitadas_No_Plano_Sao_Gravadas_Com_A_Tabela()
        Const Painel = "UC_Configura_Preco_Plano_Pagamento"
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Tabelas As New Classe_Tabelas_Preco
                Tabelas.Nova_Linha()
                Tabelas.Linha.Nome = "Varejo"
                Tabelas.Gravar_Linha()
                Dim Plano = Tabelas.Controlador_Configura_Tabela_Divisao
                For Each Parcela In {1, 2, 3}
                    Campos_Ligados_Testes.Escrever(Tabelas, Campos_Ligados_Testes.Caminho(Painel, "Parcela", "Valor"), Parcela)
                    Campos_Ligados_Testes.Escrever(Tabelas, Campos_Ligados_Testes.Caminho(Painel, "Tipo_Intervalo", "SelectedValue"), "M")
                    Campos_Ligados_Testes.Escrever(Tabelas, Campos_Ligados_Testes.Caminho(Painel, "Perc_Total", "Valor"), If(Parcela = 3, 10D, 50D))
                    Plano.Linha.Ordem_Configuracao_Tabela = Tabelas.Linha.Ordem
                    If Parcela = 3 Then Assert.Throws(Of Valor_Fora_Limites)(Sub() Plano.Adiciona_Parcela()) Else Plano.Adiciona_Parcela()
                    Plano.Nova_Linha(Tabelas.Linha.Ordem)
                Next
                Tabelas.Gravar_Linha()
            End Sub)
        Assert.Equal(2, Servidor.Comandos.Where(Function(C) C.StartsWith("INSERT [dbo].[View_Configuracoes_Tabelas_Divisao](")).Count())
    End Sub

End Class
