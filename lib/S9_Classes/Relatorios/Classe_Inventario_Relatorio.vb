Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Inventory of a branch (required): the stock of each product of the filters (supplier, manufacturer, currency, class,
''' subclass, group, family, searches 1 to 3; all when none) from the items of the movements whose stock was effected,
''' up to today or, with MovInventario_Retroativo_Considerar, up to the end of MovInventario_Retroativo_Data (a movement
''' counts at its date or, with Considerar_Estoque_Fisico, at the date its stock was effected), valued at the branch's
''' cost, average cost or a price table (Tabela_Preco). The N_Imprimir_* options leave out the products without a value,
''' with no stock, with a negative stock, inactive or of internal use; the layouts of purchases print the last one or
''' three purchases (entries of the branch up to that date); Imprimir_Produtos_Conforme_Nota_Fiscal prints the name the
''' last purchase's note gave the product; Utilizar_Outro_Tipo_Codigo_Produto prints one of its supplier codes.
''' Pesquisar_Inventario reads them (Lista) and tells how many; Abrir_Relatorios prints them.
''' </summary>
Public Class Classe_Inventario_Relatorio
    Inherits BindableBase

    Public Const Preco_Custo As Integer = 0
    Public Const Preco_Custo_Medio As Integer = -1
    Public Const Analitico As Integer = 1
    Public Const Sintetico As Integer = 2
    Public Const Por_Nome As Integer = 1
    Public Const Por_Codigo As Integer = 2

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    ''' <summary>The branch's cost and average cost, then the price tables.</summary>
    Public Shared ReadOnly Property Tipo_Lista_Tabela_Preco As List(Of Tabela_Preco_Inventario)
        Get
            Dim Lista As New List(Of Tabela_Preco_Inventario) From {
                New Tabela_Preco_Inventario With {.Tabela_Preco = Preco_Custo, .Nome = "Preço de Custo"},
                New Tabela_Preco_Inventario With {.Tabela_Preco = Preco_Custo_Medio, .Nome = "Custo Médio"}}
            Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                Lista.AddRange(Contexto.Set(Of Tabelas_Preco)().AsNoTracking().OrderBy(Function(T) T.Nome).ToList().
                               Select(Function(T) New Tabela_Preco_Inventario With {.Tabela_Preco = T.Ordem, .Nome = T.Nome}))
            End Using
            Return Lista
        End Get
    End Property

    Public Shared ReadOnly Property Tipo_Lista As New List(Of Tipo_Inventario_Relatorio) From {
        New Tipo_Inventario_Relatorio With {.Tipo_Rel = Analitico, .Nome = "Analítico"},
        New Tipo_Inventario_Relatorio With {.Tipo_Rel = Sintetico, .Nome = "Sintético"}}

    Public Shared ReadOnly Property Tipo_Lista_Ordem_Relatorio As New List(Of Ordem_Inventario_Relatorio) From {
        New Ordem_Inventario_Relatorio With {.Codigo_Ordenacao = Por_Nome, .Nome = "Nome"},
        New Ordem_Inventario_Relatorio With {.Codigo_Ordenacao = Por_Codigo, .Nome = "Código"}}

    Public Shared ReadOnly Property Tipo_Lista_Codigo_Trocar As List(Of Codigo_Trocar_Inventario) =
        Enumerable.Range(1, 6).Select(Function(N) New Codigo_Trocar_Inventario With {.Tipo_Codigo_Trocar = N, .Nome = "Código do Fornecedor " & N}).ToList()

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Moeda As New Detalhes_Sub_Tabela(Of Moedas)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupo As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Data_Retroativa As New Detalhes_Lista_Estatica

    ''' <summary>The currency chosen (its Ordem, from the currency field).</summary>
    Public Property Moedas As New Moedas

    ''' <summary>The names the settings give the three product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    Public Property Tabela_Preco As Integer = Preco_Custo
    Public Property Tipo_Rel As Integer = Analitico
    Public Property Tipo_Ordem As Integer = Por_Nome

    Public Property Considerar_Estoque_Fisico As Boolean
    Public Property N_Imprimir_Produtos_N_Tem_Preco As Boolean
    Public Property N_Imprimir_Produtos_N_Tem_Estoque_Igual_Zero As Boolean
    Public Property N_Imprimir_Produtos_Estoque_Negativo As Boolean
    Public Property N_Imprimir_Produtos_Inativos As Boolean
    Public Property N_Imprimir_Produto_Uso_Interno As Boolean
    Public Property Imprimir_Produtos_Conforme_Nota_Fiscal As Boolean
    Public Property Relatorio_Layout_3_Ultimas_Compras As Boolean
    Public Property Relatorio_Layout_Ultima_Compra As Boolean
    ''' <summary>The analytic report prints the products under their class (else in one list).</summary>
    Public Property Imprimir_Agrupado As Boolean = True

    Private _Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    ''' <summary>The supplier code Tipo_Codigo_Trocar (1 to 6) is printed instead of the product's own code.</summary>
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
        Get
            Return _Utilizar_Outro_Tipo_Codigo_Produto
        End Get
        Set(value As Boolean)
            SetProperty(_Utilizar_Outro_Tipo_Codigo_Produto, value)
            Envia_Propriedade_Alterada(NameOf(Verifica_Codigo_Normal))
        End Set
    End Property
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>The product's own code is printed (no supplier code instead).</summary>
    Public ReadOnly Property Verifica_Codigo_Normal As Boolean
        Get
            Return Not Utilizar_Outro_Tipo_Codigo_Produto
        End Get
    End Property

    Private _MovInventario_Retroativo_Considerar As Boolean
    ''' <summary>The stock is the one at the end of MovInventario_Retroativo_Data instead of today's.</summary>
    Public Property MovInventario_Retroativo_Considerar As Boolean
        Get
            Return _MovInventario_Retroativo_Considerar
        End Get
        Set(value As Boolean)
            SetProperty(_MovInventario_Retroativo_Considerar, value)
        End Set
    End Property
    Public Property MovInventario_Retroativo_Data As Date?
    ''' <summary>The text the date field shows beside the date.</summary>
    Public Property MovInventario_Retroativo_Exibir As Object

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Inventario_Relatorio)

    ''' <summary>
    ''' The stock of each product in the branch out of the items and movements given: the effected entries less exits,
    ''' with Ate only those up to the end of that day (by the movement's date or, Pela_Efetivacao, the date its stock was
    ''' effected when it has one).
    ''' </summary>
    Public Shared Function Saldos(Itens As IQueryable(Of View_Movimento_Prod_Serv), Movimentos As IQueryable(Of Movimento),
                                  Filial As Integer, Ate As Date?, Pela_Efetivacao As Boolean) As Dictionary(Of Integer, Decimal)
        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
        Dim Retroativo = Ate.HasValue, Limite = If(Ate, Date.Today).Date.AddDays(1)
        Return (From I In Itens
                Join M In Movimentos On I.Ordem_Movimento Equals M.Ordem
                Where I.Estoque_Efetivado <> 0 AndAlso Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso I.Ordem_Prod_Serv.HasValue AndAlso
                      (Not Retroativo OrElse If(Pela_Efetivacao AndAlso M.Data_Passou_Efetivacao_Estoque.HasValue, M.Data_Passou_Efetivacao_Estoque, M.Data) < Limite)
                Group If(M.Entrada_Saida = Entrada, I.Estoque_Efetivado, -I.Estoque_Efetivado) By Produto = I.Ordem_Prod_Serv.Value Into Saldo = Sum()).
                ToDictionary(Function(S) S.Produto, Function(S) S.Saldo)
    End Function

    ''' <summary>The unit value of each product by Tabela: the branch's cost or average cost, or the price of the table.</summary>
    Public Shared Function Valores(Tabela As Integer, Filial As Integer, Custos As IQueryable(Of Prod_Serv_Filial), Precos As IQueryable(Of Prod_Serv_Precos)) As Dictionary(Of Integer, Decimal)
        If Tabela > 0 Then
            Return Precos.Where(Function(P) P.Ordem_Tabela_Preco = Tabela).ToList().
                GroupBy(Function(P) P.Ordem_Prod_Serv).ToDictionary(Function(G) G.Key, Function(G) G.First().Preco)
        End If
        Return Custos.Where(Function(C) C.Ordem_Filial = Filial).ToList().GroupBy(Function(C) C.Ordem_Prod_Serv).
            ToDictionary(Function(G) G.Key, Function(G) If(Tabela = Preco_Custo_Medio, G.First().Preco_Custo_Medio, G.First().Preco_Custo))
    End Function

    ''' <summary>The products of the filters, with the inactive and internal-use ones unless left out.</summary>
    Public Function Monta_Query(Produtos As IQueryable(Of Prod_Serv), Fornecedores As IQueryable(Of Prod_Serv_Fornecedores)) As IQueryable(Of Prod_Serv)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupo), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Fornecedor = Chave_Filtro(Detalhe_Fornecedor), Moeda = If(Moedas.Ordem <> 0, Moedas.Ordem, Chave_Filtro(Detalhe_Moeda))
        Dim Sem_Inativos = N_Imprimir_Produtos_Inativos, Sem_Uso_Interno = N_Imprimir_Produto_Uso_Interno
        Return Produtos.Where(Function(P) Not (Sem_Inativos AndAlso P.Inativo) AndAlso Not (Sem_Uso_Interno AndAlso P.Uso_Interno) AndAlso
                                          (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso (Moeda = 0 OrElse P.Ordem_Moeda = Moeda) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3) AndAlso
                                          (Fornecedor = 0 OrElse Fornecedores.Any(Function(F) F.Ordem_Prod_Serv = P.Ordem AndAlso F.Ordem_Cli_For = Fornecedor)))
    End Function

    ''' <summary>The code printed for the product: its own or the supplier code chosen.</summary>
    Private Function Codigo_Impresso(P As Prod_Serv) As String
        If Not Utilizar_Outro_Tipo_Codigo_Produto Then Return P.Codigo
        Return Codigo_Fornecedor(P, Tipo_Codigo_Trocar)
    End Function

    ''' <summary>The supplier code Tipo (1 to 6) of the product, which the reports' "Apresentar" choice prints instead of its own.</summary>
    Public Shared Function Codigo_Fornecedor(P As Prod_Serv, Tipo As Integer) As String
        Return {P.Cod_Fornec1, P.Cod_Fornec2, P.Cod_Fornec3, P.Cod_Fornec4, P.Cod_Fornec5, P.Cod_Fornec6}(Math.Min(Math.Max(Tipo, 1), 6) - 1)
    End Function

    ''' <summary>The supplier code Tipo (1 to 6) of the product when it has one, else its own code.</summary>
    Public Shared Function Codigo_Fornecedor_Ou_Proprio(P As Prod_Serv, Tipo As Integer) As String
        Dim Do_Fornecedor = Codigo_Fornecedor(P, Tipo)
        Return If(String.IsNullOrWhiteSpace(Do_Fornecedor), P.Codigo, Do_Fornecedor)
    End Function

    ''' <summary>The supplier code Tipo (1 to 6) of the products, by their own code (of the first product of a code).</summary>
    Public Shared Function Codigos_Fornecedor(Produtos As IEnumerable(Of Prod_Serv), Tipo As Integer) As Dictionary(Of String, String)
        Return Produtos.GroupBy(Function(P) P.Codigo).ToDictionary(Function(G) G.Key, Function(G) Codigo_Fornecedor(G.First(), Tipo))
    End Function

    ''' <summary>
    ''' What the reports' "Trocar"/"Apresentar" choice prints for a product code: with Trocar, the supplier code Tipo (1 to 6)
    ''' of the product of that code among Codigos (read from Produtos), its own code when it has none; else the code itself.
    ''' </summary>
    Public Shared Function Trocador(Produtos As IQueryable(Of Prod_Serv), Codigos As IEnumerable(Of String), Trocar As Boolean, Tipo As Integer) As Func(Of String, String)
        If Not Trocar Then Return Function(Codigo) Codigo
        Dim Lista = Codigos.Where(Function(C) C IsNot Nothing).Distinct().ToList()
        Dim Trocados = Codigos_Fornecedor(Produtos.Where(Function(P) Lista.Contains(P.Codigo)).ToList(), Tipo)
        Return Function(Codigo) If(Codigo IsNot Nothing AndAlso Trocados.ContainsKey(Codigo) AndAlso Not String.IsNullOrWhiteSpace(Trocados(Codigo)), Trocados(Codigo), Codigo)
    End Function

    ''' <summary>
    ''' The inventory's lines of the products given: their stock (Saldos), unit value (Valores) and total, their last
    ''' three purchases (newest first), the name of the last purchase's note when asked, by the options; by name or code
    ''' under their class.
    ''' </summary>
    Public Function Montar_Linhas(Produtos As IEnumerable(Of Prod_Serv), Classes As Dictionary(Of Integer, String), Saldos As Dictionary(Of Integer, Decimal),
                                  Valores As Dictionary(Of Integer, Decimal), Compras As IEnumerable(Of Linha_Ultima_Compra)) As List(Of Linha_Inventario_Relatorio)
        Dim Por_Produto = Compras.ToLookup(Function(C) C.Ordem_Prod_Serv)
        Dim Linhas As New List(Of Linha_Inventario_Relatorio)
        For Each P In Produtos
            Dim Estoque = If(Saldos.ContainsKey(P.Ordem), Saldos(P.Ordem), 0D)
            Dim Valor = If(Valores.ContainsKey(P.Ordem), Valores(P.Ordem), 0D)
            If N_Imprimir_Produtos_N_Tem_Preco AndAlso Valor = 0 Then Continue For
            If N_Imprimir_Produtos_N_Tem_Estoque_Igual_Zero AndAlso Estoque = 0 Then Continue For
            If N_Imprimir_Produtos_Estoque_Negativo AndAlso Estoque < 0 Then Continue For
            Dim Ultimas = Por_Produto(P.Ordem).OrderByDescending(Function(C) C.Data).ThenByDescending(Function(C) C.Sequencia).Take(3).ToList()
            Dim Linha As New Linha_Inventario_Relatorio With {
                .Ordem = P.Ordem, .Codigo = Codigo_Impresso(P), .Estoque = Estoque, .Valor_Unitario = Valor, .Valor_Total = Estoque * Valor,
                .Nome = If(Imprimir_Produtos_Conforme_Nota_Fiscal AndAlso Ultimas.Count > 0 AndAlso Not String.IsNullOrEmpty(Ultimas(0).Produto), Ultimas(0).Produto, P.Nome),
                .Classe = If(Classes.ContainsKey(P.Ordem_Classe), Classes(P.Ordem_Classe), "")}
            If Ultimas.Count > 0 Then Linha.Data_Compra1 = Ultimas(0).Data : Linha.Preco_Compra1 = Ultimas(0).Preco_Unitario
            If Ultimas.Count > 1 Then Linha.Data_Compra2 = Ultimas(1).Data : Linha.Preco_Compra2 = Ultimas(1).Preco_Unitario
            If Ultimas.Count > 2 Then Linha.Data_Compra3 = Ultimas(2).Data : Linha.Preco_Compra3 = Ultimas(2).Preco_Unitario
            Linhas.Add(Linha)
        Next
        Return If(Tipo_Ordem = Por_Codigo, Linhas.OrderBy(Function(L) L.Classe).ThenBy(Function(L) L.Codigo), Linhas.OrderBy(Function(L) L.Classe).ThenBy(Function(L) L.Nome)).ToList()
    End Function

    ''' <summary>Checks the choices and reads the inventory (Lista) away from the screen's thread; gives the number of products read.</summary>
    Public Function Pesquisar_Inventario() As Task(Of Integer)
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If MovInventario_Retroativo_Considerar AndAlso Not MovInventario_Retroativo_Data.HasValue Then
            Throw New Campo_Obrigatorio_Branco("Data Retroativa", "O campo 'Data Retroativa' deve ser preenchido.")
        End If
        Dim Filial = Chave_Filtro(Detalhe_Filial), Tabela = Tabela_Preco, Pela_Efetivacao = Considerar_Estoque_Fisico
        Dim Ate = If(MovInventario_Retroativo_Considerar, MovInventario_Retroativo_Data, Nothing)
        Dim Ler_Compras = Relatorio_Layout_3_Ultimas_Compras OrElse Relatorio_Layout_Ultima_Compra OrElse Imprimir_Produtos_Conforme_Nota_Fiscal
        Return Task.Run(
            Function()
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Produtos = Monta_Query(Contexto.Set(Of Prod_Serv)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Fornecedores)().AsNoTracking()).ToList()
                    Dim Classes = Contexto.Set(Of Classes)().AsNoTracking().ToDictionary(Function(C) C.Ordem, Function(C) C.Nome)
                    Dim Estoques = Saldos(Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking(), Contexto.Set(Of Movimento)().AsNoTracking(), Filial, Ate, Pela_Efetivacao)
                    Dim Unitarios = Valores(Tabela, Filial, Contexto.Set(Of Prod_Serv_Filial)().AsNoTracking(), Contexto.Set(Of Prod_Serv_Precos)().AsNoTracking())
                    Dim Compras As New List(Of Linha_Ultima_Compra)
                    If Ler_Compras Then
                        Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
                        Dim Retroativo = Ate.HasValue, Limite = If(Ate, Date.Today).Date.AddDays(1)
                        Compras = (From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                   Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                   Where M.Entrada_Saida = Entrada AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso
                                         Not I.Linha_Excluida AndAlso I.Ordem_Prod_Serv.HasValue AndAlso (Not Retroativo OrElse M.Data < Limite)
                                   Select New Linha_Ultima_Compra With {.Ordem_Prod_Serv = I.Ordem_Prod_Serv.Value, .Produto = I.Nome, .Data = M.Data,
                                                                        .Sequencia = M.Sequencia, .Quantidade = I.Quantidade, .Preco_Unitario = I.Preco_Unitario}).ToList()
                    End If
                    Lista = Montar_Linhas(Produtos, Classes, Estoques, Unitarios, Compras)
                End Using
                Return Lista.Count
            End Function)
    End Function

    ''' <summary>The products added up per class, by class name.</summary>
    Public Shared Function Por_Classe(Linhas As IEnumerable(Of Linha_Inventario_Relatorio)) As List(Of Linha_Inventario_Relatorio)
        Return (From L In Linhas Group L By L.Classe Into Da_Classe = Group Order By Classe
                Select New Linha_Inventario_Relatorio With {.Classe = Classe, .Estoque = Da_Classe.Sum(Function(X) X.Estoque),
                                                            .Valor_Total = Da_Classe.Sum(Function(X) X.Valor_Total)}).ToList()
    End Function

    ''' <summary>Prints the products read (Lista): under their class with the purchases of the layout chosen, or one line per class.</summary>
    Public Sub Abrir_Relatorios()
        Dim Por_Classe_Rel = Tipo_Rel = Sintetico
        Dim Layout As New Modelo_Relatorio("Inventário" & If(Por_Classe_Rel, " por Classe", ""))
        If Por_Classe_Rel Then
            Layout.Coluna("Classe", "Classe").Coluna("Estoque", "Estoque", "N3", True).Coluna("Valor_Total", "Valor total", "N2", True)
        Else
            If Imprimir_Agrupado Then Layout.Campo_Grupo = "Classe"
            Layout.Titulo_Grupo = "Classe: "
            Layout.Coluna("Codigo", "Código").Coluna("Nome", "Produto").Coluna("Estoque", "Estoque", "N3", True).
                Coluna("Valor_Unitario", "Valor unitário", "N2").Coluna("Valor_Total", "Valor total", "N2", True)
            If Relatorio_Layout_3_Ultimas_Compras OrElse Relatorio_Layout_Ultima_Compra Then
                Layout.Coluna("Data_Compra1", "Última compra", "dd/MM/yyyy").Coluna("Preco_Compra1", "Preço", "N2")
            End If
            If Relatorio_Layout_3_Ultimas_Compras Then
                Layout.Coluna("Data_Compra2", "Penúltima compra", "dd/MM/yyyy").Coluna("Preco_Compra2", "Preço", "N2").
                    Coluna("Data_Compra3", "Antepenúltima compra", "dd/MM/yyyy").Coluna("Preco_Compra3", "Preço", "N2")
            End If
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Layout.Filtro("Valor", Tipo_Lista_Tabela_Preco.Where(Function(T) T.Tabela_Preco = Tabela_Preco).Select(Function(T) T.Nome).FirstOrDefault())
        If MovInventario_Retroativo_Considerar Then Layout.Filtro("Estoque em", MovInventario_Retroativo_Data, "dd/MM/yyyy")
        Layout.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Layout.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Layout.Filtro("Moeda", Detalhe_Moeda.Valor_Detalhe)
        Layout.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Layout.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Layout.Filtro("Grupo", Detalhe_Grupo.Valor_Detalhe)
        Layout.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Layout.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Layout.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Layout.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Relatorio.Abrir(If(Por_Classe_Rel, Por_Classe(Lista), Lista), Layout)
    End Sub

End Class
