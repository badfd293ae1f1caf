Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Operacoes_Testes

    <Fact>
    Public Sub Proximo_codigo_segue_o_maior_e_depois_do_maximo_usa_o_menor_livre()
        Assert.Equal(1L, Proximo_Codigo_Tabela.Livre({}, 999))
        Assert.Equal(8L, Proximo_Codigo_Tabela.Livre({"3", "7", "x", Nothing}, 999))
        Assert.Equal(2L, Proximo_Codigo_Tabela.Livre({"1", "3"}, 3))
        Assert.Equal(0L, Proximo_Codigo_Tabela.Livre({"1", "2", "3"}, 3))
    End Sub

    <Fact>
    Public Sub Orcamento_nao_movimenta_financeiro_nem_estoque_e_pedido_de_compra_nao_movimenta_estoque()
        Dim Orcamento = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Orcamento))
        Dim Pedido_Compra = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_Compra))
        Dim Venda = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Venda))

        Assert.Equal("Saida_Financeiro", Classe_Operacoes.Erro_Movimentacao(Tipos_Operacao.Saida, Orcamento, True, True))
        Assert.Equal("Saida_Estoque", Classe_Operacoes.Erro_Movimentacao(Tipos_Operacao.Saida, Orcamento, False, True))
        Assert.Equal("", Classe_Operacoes.Erro_Movimentacao(Tipos_Operacao.Saida, Venda, True, True))
        Assert.Equal("Entrada_Estoque", Classe_Operacoes.Erro_Movimentacao(Tipos_Operacao.Entrada, Pedido_Compra, False, True))
        Assert.Equal("", Classe_Operacoes.Erro_Movimentacao(Tipos_Operacao.Entrada, Pedido_Compra, True, False))
    End Sub

    <Fact>
    Public Sub Tipo_marcado_no_filtro_de_saida_deixa_na_busca_so_as_operacoes_desse_tipo()
        ' The settings are built without reading the database: an exit filter with an empty settings list.
        Dim Filtro = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Classe_Configuracoes_Filtros_Operacoes)), Classe_Configuracoes_Filtros_Operacoes)
        Filtro.Inicia_Lista_Nao_Editavel(Of Configuracoes_Filtros)()
        Dim Operacoes_Saida = {New Operacoes With {.Ordem = 1, .Tipo = "VND"}, New Operacoes With {.Ordem = 2, .Tipo = "2"}, New Operacoes With {.Ordem = 3, .Tipo = "TRS"}}.AsQueryable()

        Filtro.Tipo_Todas = False
        Filtro.Tipo_Operacao_Venda = True
        Filtro.Tipo_Operacao_Transferencia = True
        Filtro.Tipo_Operacao_Transferencia = False

        Assert.True(Filtro.Tipo_Operacao_Venda)
        Assert.False(Filtro.Tipo_Operacao_Transferencia)
        Assert.Equal({1}, Filtro.Filtrar(Operacoes_Saida, "").Select(Function(O) O.Ordem).ToArray())
    End Sub

    ''' <summary>The register's kind list offers each kind once, under its first name, its code as Operacoes.Tipo keeps it.</summary>
    <Fact>
    Public Sub Lista_de_tipos_oferece_cada_codigo_uma_vez_como_texto()
        Dim Saida = Classe_Operacoes.Lista_Tipos(GetType(Operacao_Saida))
        Assert.Equal(Saida.Count, Saida.Select(Function(T) CStr(T.Codigo)).Distinct().Count())
        Dim Venda = Assert.Single(Saida, Function(T) CStr(T.Codigo) = "VND")
        Assert.Equal("Venda", Venda.Nome)
        Assert.Contains(Saida, Function(T) CStr(T.Codigo) = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Saida.Orcamento)) AndAlso TypeOf T.Codigo Is String)
        Assert.Contains(Classe_Operacoes.Lista_Tipos(GetType(Operacao_Entrada)), Function(T) CStr(T.Codigo) = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_Compra)))
    End Sub

    ''' <summary>The register's code box: a code no operation has, typed over a loaded one, is a new operation under it.</summary>
    <Fact>
    Public Sub Codigo_livre_digitado_sobre_a_operacao_carregada_vira_nova_operacao()
        Dim Linhas As New Dictionary(Of String, IEnumerable) From {{"Operacoes", {New S9_Classe_Dados.Operacoes With {.Ordem = 3, .Codigo = "3", .Nome = "Venda", .Entrada_Saida = "S"}}}}
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Controlador As New Classe_Operacoes
                                                 Assert.True(Controlador.Acha1(3, False))
                                                 Controlador.Linha.Codigo = "99"
                                                 Linhas.Clear() ' no operation has 99
                                                 Assert.False(Controlador.Acha1(99, False))
                                                 Assert.Equal({"0", "99"}, {CStr(Controlador.Linha.Ordem), Controlador.Linha.Codigo})
                                             End Sub, Linhas)
    End Sub

    ''' <summary>A new operation's name, left: a free one is 0 to the screen's comparison, one in use gives the other's code.</summary>
    <Fact>
    Public Sub Nome_livre_compara_com_zero_e_nome_em_uso_da_o_codigo()
        Dim Linhas As New Dictionary(Of String, IEnumerable)
        Consultas_Traduzidas_Testes.Servidor(Sub()
                                                 Dim Controlador As New Classe_Operacoes
                                                 Dim Nome_Repetido As String = Controlador.Busca_Nome_Repetido("VENDA TESTE")
                                                 Assert.True(Nome_Repetido = 0)
                                                 Linhas("Operacoes") = {New S9_Classe_Dados.Operacoes With {.Ordem = 3, .Codigo = "3", .Nome = "VENDA TESTE", .Entrada_Saida = "S"}}
                                                 Assert.Equal("3", Controlador.Busca_Nome_Repetido("VENDA TESTE"))
                                             End Sub, Linhas)
    End Sub

End Class
