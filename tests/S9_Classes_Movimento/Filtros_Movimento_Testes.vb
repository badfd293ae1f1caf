Imports System.Reflection
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Filtros_Movimento_Testes

    ' The filters are built without reading the database: an empty settings list and blank code fields.
    Private Shared Function Filtro() As Classe_Configuracoes_Filtros_Movimento
        Dim Novo = DirectCast(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Classe_Configuracoes_Filtros_Movimento)), Classe_Configuracoes_Filtros_Movimento)
        Novo.Inicia_Lista_Nao_Editavel(Of Configuracoes_Filtros)()
        For Each Campo In GetType(Classe_Configuracoes_Filtros_Movimento).GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(F) F.Name.StartsWith("_Detalhe_"))
            Campo.SetValue(Novo, Activator.CreateInstance(Campo.FieldType, "", "Codigo", "Nome", "Ordem", 0D, Nothing, "", Nothing))
        Next
        Return Novo
    End Function

    <Fact>
    Public Sub Busca_Aplica_Produto_Documento_Fiscal_E_Pedido_De_Compra_Escolhidos()
        Dim Movimentos = {1, 2, 3}.Select(Function(O) New View_Movimento_Pesquisa With {.Ordem_Movimento = O, .Entrada_Saida = "E", .Tipo = If(O = 2, "1", "11")}).ToList().AsQueryable()
        Dim Itens = {New View_Movimento_Prod_Serv With {.Ordem_Movimento = 1, .Ordem_Prod_Serv = 7, .Ordem_Cor = 2},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 2, .Ordem_Prod_Serv = 7, .Ordem_Cor = 3},
                     New View_Movimento_Prod_Serv With {.Ordem_Movimento = 3, .Ordem_Prod_Serv = 7, .Linha_Excluida = True}}.AsQueryable()
        Dim Documentos = {New Movimento_Documentos_Fiscais With {.Ordem_Movimento = 2, .Modelo = "55"},
                          New Movimento_Documentos_Fiscais With {.Ordem_Movimento = 3, .Modelo = "02"}}.AsQueryable()
        Dim Ordens = Function(F As Classe_Configuracoes_Filtros_Movimento) F.Filtrar(Movimentos, "", Itens, Documentos).Select(Function(M) M.Ordem_Movimento).ToArray()

        Dim Produto = Filtro()
        Produto.Ordem_Prod_Serv = 7
        Assert.Equal({1, 2}, Ordens(Produto))
        Produto.Ordem_Cor = 3
        Assert.Equal({2}, Ordens(Produto))

        Dim Fiscal = Filtro()
        Fiscal.Somente_NFe_NFCe_Cupom_Fiscal = True
        Assert.Equal({2}, Ordens(Fiscal))
        Dim Consumidor = Filtro()
        Consumidor.Somente_Nota_Ao_Consumidor = True
        Assert.Equal({3}, Ordens(Consumidor))

        Dim Pedidos = Filtro()
        Pedidos.Tipo_Operacao_Pedido_Compra = True
        Assert.Equal({2}, Ordens(Pedidos))

        ' The exchange's sale search turns on every Tipo_Operacao_ filter, the purchase orders' too: its sales are listed.
        Dim Troca = Filtro()
        For Each P In Troca.GetType().GetProperties().Where(Function(X) X.Name.StartsWith("Tipo_Operacao") AndAlso X.PropertyType Is GetType(Boolean))
            P.SetValue(Troca, True)
        Next
        Dim Vendas = {New View_Movimento_Pesquisa With {.Ordem_Movimento = 4, .Entrada_Saida = "S", .Tipo = "VND"}}.AsQueryable()
        Assert.Equal({4}, Troca.Filtrar(Vendas, "").Select(Function(M) M.Ordem_Movimento))
    End Sub

    <Fact>
    Public Sub Busca_Aplica_Observacao_E_Valor_Do_Movimento()
        Dim Pesquisas = {1, 2}.Select(Function(O) New View_Movimento_Pesquisa With {.Ordem_Movimento = O, .Entrada_Saida = "S", .Tipo = "VND"}).ToList().AsQueryable()
        Dim Movimentos = {New Movimento With {.Ordem = 1, .Observacao = "entregar urgente", .Preco_Final_Somado = 35D},
                          New Movimento With {.Ordem = 2, .Observacao = "", .Preco_Final_Somado = 20D}}.AsQueryable()
        Dim Ordens = Function(F As Classe_Configuracoes_Filtros_Movimento) F.Filtrar(Pesquisas, "", Nothing, Nothing, Movimentos).Select(Function(M) M.Ordem_Movimento).ToArray()

        Dim Filtrado = Filtro()
        Assert.Equal({1, 2}, Ordens(Filtrado))
        Filtrado.Observacao = "urgente"
        Assert.Equal({1}, Ordens(Filtrado))
        Filtrado.Observacao = "nada"
        Assert.Empty(Ordens(Filtrado))
        Filtrado.Observacao = ""
        Filtrado.Valor = 35D
        Assert.Equal({1}, Ordens(Filtrado))
    End Sub

    ''' <summary>What is typed in the movement's OBSERVACOES box (a sale's and an entry's) is the observation the search's Observacao filter reads.</summary>
    <Fact>
    Public Sub Observacao_Digitada_No_Movimento_E_A_Que_A_Busca_Le()
        Dim Pesquisas = {New View_Movimento_Pesquisa With {.Ordem_Movimento = 1, .Entrada_Saida = "S", .Tipo = "VND"}}.AsQueryable()
        For Each Caixa In {"Texto_Observacoes", "Texto_Observacoes_Entrada"}
            Dim Venda As New Movimento With {.Ordem = 1}
            Campos_Ligados_Testes.Escrever(Venda, Campos_Ligados_Testes.Caminho("MovementScreenBase", Caixa, "Text").Replace("Controlador_Movimento.Linha.", ""), "entregar pela manha")
            Dim Filtrado = Filtro()
            Filtrado.Observacao = "manha"
            Assert.Equal({1}, Filtrado.Filtrar(Pesquisas, "", Nothing, Nothing, {Venda}.AsQueryable()).Select(Function(M) M.Ordem_Movimento))
        Next
    End Sub

    ''' <summary>The reference typed in the sale's REFERENCIA INTERNA box is kept with the movement, and the search's Ref. Interna box finds it.</summary>
    <Fact>
    Public Sub Referencia_Interna_Digitada_Na_Venda_E_A_Que_A_Busca_Acha()
        Dim Pesquisas = {1, 2}.Select(Function(O) New View_Movimento_Pesquisa With {.Ordem_Movimento = O, .Entrada_Saida = "S", .Tipo = "VND"}).ToList().AsQueryable()
        Dim Venda As New Movimento With {.Ordem = 1, .Observacao = ""}
        Campos_Ligados_Testes.Escrever(Venda, Campos_Ligados_Testes.Caminho("MovementScreenBase", "Referencia_Interna", "Text").Replace("Controlador_Movimento.Linha.", ""), "PED-778")
        Dim Filtrado = Filtro()
        Campos_Ligados_Testes.Escrever(Filtrado, Campos_Ligados_Testes.Caminho("uc_movimento_busca_filtro_basico", "Ref_Interna", "Text").Replace("Controlador_Filtros.", ""), "778")
        Dim Movimentos = {Venda, New Movimento With {.Ordem = 2, .Documento = "", .Observacao = ""}}.AsQueryable()
        Assert.Equal({1}, Filtrado.Filtrar(Pesquisas, "", Nothing, Nothing, Movimentos).Select(Function(M) M.Ordem_Movimento))
        Dim Na_Venda = Filtro()
        Campos_Ligados_Testes.Escrever(Na_Venda, Campos_Ligados_Testes.Caminho("UC_Movimento_Busca_Filtro_Cabecalho", "Obs_Ref_Interna", "Text").Replace("Controlador_Filtros.", ""), "PED")
        Assert.Equal({1}, Na_Venda.Filtrar(Pesquisas, "", Nothing, Nothing, Movimentos).Select(Function(M) M.Ordem_Movimento))
    End Sub

    ''' <summary>The value filter compares the total as the radio checked says (its option written where it binds): 35,00 and 10,00 against 20,00.</summary>
    <Fact>
    Public Sub Valor_Compara_Como_Diz_O_Radio_Marcado()
        Dim Pesquisas = {1, 2}.Select(Function(O) New View_Movimento_Pesquisa With {.Ordem_Movimento = O, .Entrada_Saida = "S", .Tipo = "VND"}).ToList().AsQueryable()
        Dim Movimentos = {New Movimento With {.Ordem = 1, .Preco_Final_Somado = 35D}, New Movimento With {.Ordem = 2, .Preco_Final_Somado = 10D}}.AsQueryable()
        Dim Filtrado = Filtro()
        Filtrado.Valor = 20D
        For Each Caso In {({1}, "Superior"), ({2}, "Inferior"), ({1, 2}, "Todos")}
            Dim Radio = CStr(XElement.Parse(Campos_Ligados_Testes.Fonte("uc_movimento_busca_filtro_basico.xaml")).Descendants().Single(Function(E) CStr(E.Attribute("{http://schemas.microsoft.com/winfx/2006/xaml}Name")) = Caso.Item2).Attribute("IsChecked"))
            Campos_Ligados_Testes.Escrever(Filtrado, Campos_Ligados_Testes.Caminho_Da_Ligacao(Radio).Replace("Controlador_Filtros.", ""), Text.RegularExpressions.Regex.Match(Radio, "ConverterParameter=(\w+)").Groups(1).Value)
            Assert.Equal(Caso.Item1, Filtrado.Filtrar(Pesquisas, "", Nothing, Nothing, Movimentos).Select(Function(M) M.Ordem_Movimento))
        Next
    End Sub

End Class
