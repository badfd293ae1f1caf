Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Classe_Imposto_Testes

    Private Shared Function Operacao_Valida() As View_Classe_Imposto_Operacao
        Return New View_Classe_Imposto_Operacao With {.Ordem = 5, .Ordem_Operacao = 3, .Codigo_Operacao = "001", .Ordem_CFOP_Prod_NF = 12,
                                                      .Estados = "SP;RJ", .ICMS_CST_CSOSN = "00", .PIS_COFINS_CST = "01"}
    End Function

    Private Shared Function Campo_Em_Falta(Controlador As Classe_Classe_Imposto_Operacao, Parte As Classe_Classe_Imposto_Operacao.Parte_Validacao) As String
        Return Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Controlador.Valida_Linha(Parte)).Nome_Campo
    End Function

    <Fact>
    Public Sub Validacao_Da_Operacao_Nomeia_O_Campo_Da_Tela()
        Dim Controlador As New Classe_Classe_Imposto_Operacao
        Controlador.Iniciar_Classe(1)
        Dim Linha = Operacao_Valida()
        Controlador.Linha = Linha
        Controlador.Valida_Linha(Classe_Classe_Imposto_Operacao.Parte_Validacao.Tudo)

        Linha.Estados = ""
        Assert.Equal("Estados", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Geral))
        Linha.Estados = "RJ"
        Linha.Ordem_CFOP_Prod_NF = 0
        Assert.Equal("Nome CFOP", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Geral))
        Linha.Ordem_CFOP_Serv_NF = 20
        ' With only a service CFOP the product taxes are not asked for, the service ones are.
        Linha.ICMS_CST_CSOSN = ""
        Controlador.Valida_Linha(Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_ICMS)
        Assert.Equal("PIS COFINS CST Servico", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_PIS_COFINS_Servico))
        Linha.Ordem_CFOP_Prod_NF = 12
        Assert.Equal("CST|CSOSN", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_ICMS))
        Linha.ICMS_CST_CSOSN = "20"
        Linha.ICMS_Norm_Percentual_Desoneracao = 5
        Assert.Equal("Motivo Desoneração", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Imposto_ICMS))
        Linha.Ordem_Operacao = 0
        Assert.Equal("Operação", Campo_Em_Falta(Controlador, Classe_Classe_Imposto_Operacao.Parte_Validacao.Tudo))
    End Sub

    <Fact>
    Public Sub Mesma_Operacao_Nao_Repete_Estado_Na_Classe()
        Dim Controlador As New Classe_Classe_Imposto_Operacao
        Controlador.Iniciar_Classe(1)
        Dim Existente As New View_Classe_Imposto_Operacao With {.Ordem = 9, .Ordem_Operacao = 3, .Codigo_Operacao = "001", .Estados = "MG;RJ"}
        Dim Outra_Operacao As New View_Classe_Imposto_Operacao With {.Ordem = 10, .Ordem_Operacao = 4, .Estados = "SP"}
        Controlador.Lista.Add(Existente)
        Controlador.Lista.Add(Outra_Operacao)
        Controlador.Linha = Operacao_Valida()

        Dim Erro = Assert.Throws(Of Valor_Ja_Usado_No_Registro)(Sub() Controlador.Valida_Linha(Classe_Classe_Imposto_Operacao.Parte_Validacao.Geral))
        Assert.Same(Existente, Erro.Objeto_Anterior)

        Controlador.Linha.Estados = "SP"
        Controlador.Valida_Linha(Classe_Classe_Imposto_Operacao.Parte_Validacao.Geral)
    End Sub

    <Fact>
    Public Sub Estados_Marcados_Ficam_Na_Ordem_Da_Tela()
        Dim Controlador As New Classe_Classe_Imposto_Operacao
        Controlador.Linha = New View_Classe_Imposto_Operacao With {.Estados = "SP"}
        Controlador.UF_AC = True
        Controlador.UF_EX = True
        Controlador.UF_SP = False
        Assert.Equal("AC;EX", Controlador.Linha.Estados)
        Assert.True(Controlador.UF_AC)
        Assert.False(Controlador.UF_SP)
    End Sub

    <Fact>
    Public Sub Simulador_Calcula_Os_Impostos_Da_Operacao()
        Dim Controlador As New Classe_Classe_Imposto_Operacao
        Controlador.Linha = New View_Classe_Imposto_Operacao With {
            .ICMS_Calcula_Norm = 1, .ICMS_Percentual_Norm = 18, .ICMS_Norm_Percentual_Base_Reduzida = 10,
            .IPI_Calcula = 1, .IPI_Percentual = 10,
            .ICMS_Calcula_Subst = True, .ICMS_Subst_Percentual_MVA = 40, .ICMS_Subst_Percentual_ICMS = 18,
            .PIS_Percentual_Norm = 1.65D, .COFINS_Percentual_Norm = 7.6D}
        Dim Simulador = Controlador.Controlador_Simulador
        Simulador.Recalcular_Valores()

        Assert.Equal(90D, Simulador.Base_ICMS)
        Assert.Equal(16.2D, Simulador.Valor_ICMS)
        Assert.Equal(10D, Simulador.Valor_IPI)
        Assert.Equal(154D, Simulador.Base_ICMS_Subst)          ' (100 + 10) x 1.40
        Assert.Equal(11.52D, Simulador.Valor_ICMS_Subst)       ' 27.72 - 16.20
        Assert.Equal(1.65D, Simulador.Valor_PIS)
        Assert.Equal(7.6D, Simulador.Valor_COFINS)

        Controlador.Linha.ICMS_Norm_Percentual_Diferido = 50
        Simulador.Recalcular_Valores()
        Assert.Equal(8.1D, Simulador.Valor_ICMS_Diferido)
        Assert.Equal(8.1D, Simulador.Valor_ICMS)
    End Sub

    ''' <summary>
    ''' Operation 3 of class 1 in SP (CST 00, calcula on, 18 %) and then in RJ (CST 20, 12 %, the base reduced to 70 %), PIS 1,65 %
    ''' and COFINS 7,6 %, typed where the ICMS and PIS/COFINS pages bind them: each is written with its rates, flag and reduction.
    ''' </summary>
    <Fact>
    Public Sub Aliquotas_Digitadas_Nas_Paginas_De_Impostos_Sao_Gravadas()
        Dim ICMS = Function(Caixa As String, Atributo As String) Campos_Ligados_Testes.Caminho("UC_Classes_Impostos_Imposto_ICMS", Caixa, Atributo)
        Dim PIS_COFINS = Function(Caixa As String) Campos_Ligados_Testes.Caminho("UC_Classes_Impostos_Imposto_PIS_COFINS", Caixa, "Valor")
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Classe = New With {.Controlador_Operacoes = New Classe_Classe_Imposto_Operacao}
                Dim Operacoes = Classe.Controlador_Operacoes
                For Each Digitado In {(UF:="SP", CST:="00", Percentual:=18D, Reduzida_Para:=0D), (UF:="RJ", CST:="20", Percentual:=12D, Reduzida_Para:=70D)}
                    Operacoes.Nova_Linha(1)
                    Operacoes.Linha.Ordem_Operacao = 3
                    Operacoes.Linha.Ordem_CFOP_Prod_NF = 12
                    Operacoes.Linha.Estados = Digitado.UF
                    Operacoes.Linha.ICMS_CST_CSOSN = Digitado.CST
                    Operacoes.Linha.PIS_COFINS_CST = "01"
                    Campos_Ligados_Testes.Escrever(Operacoes, ICMS("Calcula_ICMS_Normal", "IsChecked"), True)
                    Campos_Ligados_Testes.Escrever(Operacoes, ICMS("Perc_ICMS_Normal", "Valor"), Digitado.Percentual)
                    Campos_Ligados_Testes.Escrever(Operacoes, ICMS("Valor_Base_Normal_Reduzida_Para", "Valor"), Digitado.Reduzida_Para)
                    Campos_Ligados_Testes.Escrever(Classe, PIS_COFINS("Percentual_Norm"), 1.65D)
                    Campos_Ligados_Testes.Escrever(Classe, PIS_COFINS("Percentual_Norm_COFINS"), 7.6D)
                    Operacoes.Gravar_Linha()
                Next
            End Sub)
        Dim Gravadas = Servidor.Valores.Where(Function(V) V.ContainsKey("ICMS_Percentual_Norm")).ToList()
        Assert.Equal({"SP", "RJ"}, Gravadas.Select(Function(V) CStr(V("Estados"))))
        Assert.Equal({1D, 18D, 0D, 1.65D, 7.6D, 1D, 12D, 30D, 1.65D, 7.6D}, Gravadas.SelectMany(Function(V) {"ICMS_Calcula_Norm", "ICMS_Percentual_Norm", "ICMS_Norm_Percentual_Base_Reduzida", "PIS_Percentual_Norm", "COFINS_Percentual_Norm"}.Select(Function(C) CDec(V(C)))))
    End Sub

    <Fact>
    Public Sub Proximo_Codigo_Segue_O_Maior_Numerico()
        Assert.Equal(8, Classe_Classe_Imposto.Proximo_Codigo_Livre({"1", "7", "x", " 3", Nothing}))
        Assert.Equal(1, Classe_Classe_Imposto.Proximo_Codigo_Livre(New String() {}))
    End Sub

    <Fact>
    Public Sub Listas_De_CST_E_CSOSN_Do_ICMS_Trazem_As_Situacoes_De_Cada_Regime()
        Dim Controlador As New Classe_Classe_Imposto_Operacao
        Assert.Equal({"00", "10", "20", "30", "40", "41", "50", "51", "60", "70", "90"},
                     Controlador.Controlador_Combo_View_CST_ICMS.Fornecedor_de_Dados.Select(Function(F) F.Codigo))
        Assert.Equal({"101", "102", "103", "201", "202", "203", "300", "400", "500", "900"},
                     Controlador.Controlador_Combo_View_Classe_Imposto_CSOSN.Fornecedor_de_Dados.Select(Function(F) F.Codigo))
    End Sub

    ''' <summary>
    ''' The related operations panel of the tax classes search lists, where its list binds, the operations of the class chosen
    ''' as its code-behind searches them (into the panel's own Controlador_Operacoes).
    ''' </summary>
    <Fact>
    Public Sub Operacoes_Relacionadas_Da_Classe_Sao_Listadas()
        Dim Operacoes = {New View_Classe_Imposto_Operacao With {.Ordem = 1, .Ordem_Classe_Imposto = 5}, New View_Classe_Imposto_Operacao With {.Ordem = 2, .Ordem_Classe_Imposto = 5}}
        Dim Listadas As IList = Nothing
        Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Painel = New With {.Controlador_Operacoes = New Classe_Classe_Imposto_Operacao}
                Painel.Controlador_Operacoes.Pesquisar(5, True)
                Listadas = CType(Campos_Ligados_Testes.Ler(Painel, Campos_Ligados_Testes.Caminho("UC_Classes_Impostos_Busca_Operacoes_Relacionadas", "Lista_Operacoes", "ItemsSource")), IList)
            End Sub, New Dictionary(Of String, IEnumerable) From {{"View_Classe_Imposto_Operacao", Operacoes}})
        Assert.Equal({1, 2}, Listadas.Cast(Of View_Classe_Imposto_Operacao)().Select(Function(O) O.Ordem))
    End Sub

    ''' <summary>The related operations panel of two tax classes lists each class's operation by the name its item template shows.</summary>
    <Fact>
    Public Sub Operacoes_Relacionadas_Mostram_O_Nome_Da_Operacao()
        Dim Modelo = XElement.Parse(Campos_Ligados_Testes.Fonte("UC_Classes_Impostos_Busca_Operacoes_Relacionadas.xaml")).Descendants().Single(Function(E) E.Name.LocalName = "DataTemplate")
        Dim Caminho = Campos_Ligados_Testes.Caminho_Da_Ligacao(CStr(Modelo.Descendants().Single().Attribute("Text")))
        For Each Classe In {(Ordem:=1, Operacao:=2, Nome:="Venda isenta"), (Ordem:=4, Operacao:=7, Nome:="Devolução")}
            Dim Operacoes As Classe_Classe_Imposto_Operacao = Nothing
            Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    Operacoes = New Classe_Classe_Imposto_Operacao
                    Operacoes.Pesquisar(Classe.Ordem, True)
                End Sub,
                New Dictionary(Of String, IEnumerable) From {{"View_Classe_Imposto_Operacao", {New View_Classe_Imposto_Operacao With {.Ordem = 1, .Ordem_Classe_Imposto = Classe.Ordem, .Ordem_Operacao = Classe.Operacao}}},
                                                             {"Operacoes", {New Operacoes With {.Ordem = Classe.Operacao, .Nome = Classe.Nome}}}})
            Assert.Equal(Classe.Nome, Campos_Ligados_Testes.Ler(Assert.Single(Operacoes.Lista.Cast(Of Object)()), Caminho))
        Next
    End Sub

    ''' <summary>The register's code box: a code no tax class has, typed over a loaded one, is a new tax class under it.</summary>
    <Fact>
    Public Sub Codigo_Livre_Digitado_Sobre_A_Classe_Carregada_Vira_Nova_Classe()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Classe_Imposto", {New S9_Classe_Dados.Classe_Imposto With {.Ordem = 10, .Codigo = "10", .Nome = "Classe Dez", .Tipo_Operacao = "S"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Controlador As New Classe_Classe_Imposto
                                                 Assert.True(Controlador.Acha1(10, False))
                                                 Controlador.Linha.Codigo = "13"
                                                 Linhas.Clear() ' no class has 13
                                                 Assert.False(Controlador.Acha1(13, False))
                                                 Assert.Equal({"0", "13"}, {CStr(Controlador.Linha.Ordem), Controlador.Linha.Codigo})
                                             End Sub, Linhas)
    End Sub

End Class
