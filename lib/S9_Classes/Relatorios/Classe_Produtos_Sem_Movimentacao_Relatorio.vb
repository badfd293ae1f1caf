Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the products without movement: the products (goods, active) of the supplier and classification filters
''' chosen (all when none) that had no movement in the branch chosen (required) between the two dates, counting only the
''' movements of the kinds of operation ticked (every kind when none is ticked; Outros: the kinds not listed), with their
''' stock in the branch and, when asked, their last sale and last purchase. Only the products with stock are listed,
''' unless the ones with stock at or below zero are asked for (those with no stock at all can still be left out); the
''' products registered from a date on can be left out. With Marcar_Inativos the products listed are marked inactive.
''' </summary>
Public Class Classe_Produtos_Sem_Movimentacao_Relatorio
    Inherits BindableBase

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Classe As New Detalhes_Sub_Tabela(Of Classes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_SubClasse As New Detalhes_Sub_Tabela(Of Subclasses)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Grupos As New Detalhes_Sub_Tabela(Of Grupos)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Familia As New Detalhes_Sub_Tabela(Of Familias)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fabricante As New Detalhes_Sub_Tabela(Of Fabricantes)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa1 As New Detalhes_Sub_Tabela(Of Pesquisa1)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa2 As New Detalhes_Sub_Tabela(Of Pesquisa2)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Pesquisa3 As New Detalhes_Sub_Tabela(Of Pesquisa3)(Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The names the settings give the three custom product searches.</summary>
    Public ReadOnly Property Pesquisa1 As String = Ambiente.Configuracao_Produto.PESQUISA_1
    Public ReadOnly Property Pesquisa2 As String = Ambiente.Configuracao_Produto.PESQUISA_2
    Public ReadOnly Property Pesquisa3 As String = Ambiente.Configuracao_Produto.PESQUISA_3

    ''' <summary>The period in which the products had no movement.</summary>
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date? = Date.Today
    Public Property Mostrar_Ultima_Venda As Boolean
    Public Property Mostrar_Ultima_Compra As Boolean
    ''' <summary>The products with stock at or below zero are listed too.</summary>
    Public Property Mostrar_Estoque_Menor_Igual_Zero As Boolean
    ''' <summary>The products with no stock at all are left out.</summary>
    Public Property Nao_Mostrar_Sem_Estoque As Boolean
    ''' <summary>The products registered from Data_Cadastro_A_Partir on are left out.</summary>
    Public Property Nao_Mostrar_Cadastrados_A_Partir As Boolean
    Public Property Data_Cadastro_A_Partir As Date?
    ''' <summary>The products listed are marked inactive.</summary>
    Public Property Marcar_Inativos As Boolean
    Public Property Ordem As Ordem_Produtos_Sem_Movimentacao
    Public ReadOnly Property Lista_Ordens As Lista_Combo = Ex_Enumeradores.Listar(Of Ordem_Produtos_Sem_Movimentacao)(GetType(Ordem_Produtos_Sem_Movimentacao))

    ''' <summary>The order chosen, as the log names the report printed.</summary>
    Public ReadOnly Property Tipo_Selecionado As String
        Get
            Return Ex_Enumeradores.Ler_Nome(Ordem)
        End Get
    End Property

    ''' <summary>The products read by the last search.</summary>
    Public Property Lista As New List(Of Linha_Produto_Sem_Movimentacao)

#Region "Operações"

    ''' <summary>The kinds of operation (Operacoes.Tipo) each operation box stands for; Outros: the kinds none stands for.</summary>
    Friend Shared ReadOnly Tipos_Operacoes As New Dictionary(Of String, String()) From {
        {"Operacoes_Saida_Venda", Codigos(Enumerador.Operacao_Saida.Venda)},
        {"Operacoes_Saida_Pre_Venda", Codigos(Enumerador.Operacao_Saida.Pre_Venda)},
        {"Operacoes_Saida_Consignacao", Codigos(Enumerador.Operacao_Saida.Consignado)},
        {"Operacoes_Saida_Venda_De_Produtos_Consignados", Codigos(Enumerador.Operacao_Saida.Venda_Consignado)},
        {"Operacoes_Saida_Devolucao_Produtos_Consignados", Codigos(Enumerador.Operacao_Saida.Devolucao_Consignado)},
        {"Operacoes_Saida_Transferencia", Codigos(Enumerador.Operacao_Saida.Transferencia)},
        {"Operacoes_Saida_Ajustes_Estoque", Codigos(Enumerador.Operacao_Saida.SAIDA_AJUSTE_ESTOQUE)},
        {"Operacoes_Saida_Gratis", Codigos(Enumerador.Operacao_Saida.DEVOLUCAO_AMOSTRA_GRATIS)},
        {"Operacoes_Saida_Orcamento_Venda", Codigos(Enumerador.Operacao_Saida.Orçamento_Venda)},
        {"Operacoes_Saida_DAV", Codigos(Enumerador.Operacao_Saida.Dav)},
        {"Operacoes_Saida_DAV_OS", Codigos(Enumerador.Operacao_Saida.DAV_OS)},
        {"Operacoes_Saida_Devolucao_Fornecedor", Codigos(Enumerador.Operacao_Saida.Saida_DEVCMP)},
        {"Operacoes_Saida_Reserva_Mercadorias", Codigos(Enumerador.Operacao_Saida.Reserva)},
        {"Operacoes_Saida_VEF", Codigos(Enumerador.Operacao_Saida.Entrega_Futura)},
        {"Operacoes_Saida_Entrega_VEF", Codigos(Enumerador.Operacao_Saida.Entrega_VEF)},
        {"Operacoes_Saida_Pedido_Venda", Codigos(Enumerador.Operacao_Saida.Pedido_Venda)},
        {"Operacoes_Entrada_Compra", Codigos(Enumerador.Operacao_Entrada.Compra, Enumerador.Operacao_Entrada.Entrada_Compra)},
        {"Operacoes_Entrada_Compra_Produtos_Consignados", Codigos(Enumerador.Operacao_Entrada.Compra_Consignado)},
        {"Operacoes_Entrada_Recebimento_Consignacao", Codigos(Enumerador.Operacao_Entrada.Consignado)},
        {"Operacoes_Entrada_Devolucao_Produtos_Consignados", Codigos(Enumerador.Operacao_Entrada.Devolucao_Consignado, Enumerador.Operacao_Entrada.Devolucao_Consignacao, Enumerador.Operacao_Entrada.Entrada_Devolucao_Consignacao)},
        {"Operacoes_Entrada_Transferencia", Codigos(Enumerador.Operacao_Entrada.Transferencia)},
        {"Operacoes_Entrada_Ajuste_Estoque", Codigos(Enumerador.Operacao_Entrada.Inventario)},
        {"Operacoes_Entrada_Gratis", Codigos(Enumerador.Operacao_Entrada.Entrada_Gratis)},
        {"Operacoes_Entrada_Cancelamento_VEF", Codigos(Enumerador.Operacao_Entrada.Baixa_Entrega)},
        {"Operacoes_Entrada_Cancelamento_Entrega_Realizada_VEF", Codigos(Enumerador.Operacao_Entrada.Baixa_Entrega_Realizada)},
        {"Operacoes_Entrada_Pedido_Compra", Codigos(Enumerador.Operacao_Entrada.Pedido_de_Compra, Enumerador.Operacao_Entrada.Pedido_Compra)},
        {"Operacoes_Entrada_Devolucao_Cliente", Codigos(Enumerador.Operacao_Entrada.Devolucao_de_Mercadoria_de_Cliente, Enumerador.Operacao_Entrada.Devolucao_Venda)}
}

    Private Shared Function Codigos(ParamArray Tipos As [Enum]()) As String()
        Return Tipos.Select(Function(T) CStr(Ex_Enumeradores.Ler_Codigo(T))).ToArray()
    End Function

    Private ReadOnly _Operacoes As New HashSet(Of String)

    Private Function Marcada(<Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing) As Boolean
        Return _Operacoes.Contains(Nome)
    End Function

    Private Sub Marcar(Valor As Boolean, <Runtime.CompilerServices.CallerMemberName> Optional Nome As String = Nothing)
        If Valor = _Operacoes.Contains(Nome) Then Return
        If Valor Then _Operacoes.Add(Nome) Else _Operacoes.Remove(Nome)
        Envia_Propriedade_Alterada(Nome)
    End Sub

    ''' <summary>The kinds of operation of the boxes ticked of one direction (Saida or Entrada); Outros: whether that box is ticked.</summary>
    Private Function Tipos_Marcados(Direcao As String, ByRef Outros As Boolean) As List(Of String)
        Outros = _Operacoes.Contains("Operacoes_" & Direcao & "_Outros")
        Return Tipos_Operacoes.Where(Function(T) T.Key.StartsWith("Operacoes_" & Direcao & "_") AndAlso _Operacoes.Contains(T.Key)).SelectMany(Function(T) T.Value).ToList()
    End Function

    Friend Shared Function Tipos_Listados(Direcao As String) As List(Of String)
        Return Tipos_Operacoes.Where(Function(T) T.Key.StartsWith("Operacoes_" & Direcao & "_")).SelectMany(Function(T) T.Value).ToList()
    End Function

    Public Property Operacoes_Saida_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Pre_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Consignacao As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Venda_De_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Devolucao_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Transferencia As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Ajustes_Estoque As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Gratis As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Orcamento_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_DAV As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_DAV_OS As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Devolucao_Fornecedor As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Reserva_Mercadorias As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Entrega_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Pedido_Venda As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Saida_Outros As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Compra As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Compra_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Recebimento_Consignacao As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Devolucao_Produtos_Consignados As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Transferencia As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Ajuste_Estoque As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Pedido_Compra As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Gratis As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Devolucao_Cliente As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Outros As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Cancelamento_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

    Public Property Operacoes_Entrada_Cancelamento_Entrega_Realizada_VEF As Boolean
        Get
            Return Marcada()
        End Get
        Set(value As Boolean)
            Marcar(value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The products without movement among the products given: those not among the ones moved, with stock (at or below
    ''' zero too when asked, those with none at all left out when asked), registered before Cadastrados_A_Partir (when
    ''' given), in the order chosen.
    ''' </summary>
    Public Shared Function Sem_Movimentacao(Produtos As IEnumerable(Of Linha_Produto_Sem_Movimentacao), Movimentados As ICollection(Of Integer),
                                            Mostrar_Estoque_Menor_Igual_Zero As Boolean, Nao_Mostrar_Sem_Estoque As Boolean, Cadastrados_A_Partir As Date?,
                                            Ordem As Ordem_Produtos_Sem_Movimentacao) As List(Of Linha_Produto_Sem_Movimentacao)
        Dim Lista = Produtos.Where(Function(P) Not Movimentados.Contains(P.Ordem_Prod_Serv) AndAlso
                                       (P.Estoque > 0 OrElse (Mostrar_Estoque_Menor_Igual_Zero AndAlso Not (Nao_Mostrar_Sem_Estoque AndAlso P.Estoque = 0))) AndAlso
                                       (Not Cadastrados_A_Partir.HasValue OrElse Not P.Data_Cadastro.HasValue OrElse P.Data_Cadastro.Value.Date < Cadastrados_A_Partir.Value.Date))
        Select Case Ordem
            Case Ordem_Produtos_Sem_Movimentacao.Codigo : Return Lista.OrderBy(Function(P) P.Codigo).ToList()
            Case Ordem_Produtos_Sem_Movimentacao.Estoque : Return Lista.OrderByDescending(Function(P) P.Estoque).ThenBy(Function(P) P.Produto).ToList()
            Case Else : Return Lista.OrderBy(Function(P) P.Produto).ToList()
        End Select
    End Function

    Private Sub Validar()
        If Not String.IsNullOrWhiteSpace(Convert.ToString(Detalhe_Filial.Valor_Chave)) AndAlso Detalhe_Filial.Valor_Salvar Is Nothing Then
            Throw New Campo_Incorreto("Filial", "Filial não encontrada.")
        End If
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "Informe a data inicial.")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "Informe a data final.")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final deve ser igual ou posterior à data inicial.")
        If Nao_Mostrar_Cadastrados_A_Partir AndAlso Not Data_Cadastro_A_Partir.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Cadastro", "Informe a data de cadastro.")
    End Sub

    ''' <summary>Checks the choices and reads the products without movement (Lista), marking them inactive when asked, away from the screen's thread.</summary>
    Public Function Buscar_ProdutosAsync() As Task
        Validar()
        Dim Filial = Chave_Filtro(Detalhe_Filial), Fornecedor = Chave_Filtro(Detalhe_Fornecedor)
        Dim Classe = Chave_Filtro(Detalhe_Classe), Subclasse = Chave_Filtro(Detalhe_SubClasse), Grupo = Chave_Filtro(Detalhe_Grupos), Familia = Chave_Filtro(Detalhe_Familia)
        Dim Fabricante = Chave_Filtro(Detalhe_Fabricante), P1 = Chave_Filtro(Detalhe_Pesquisa1), P2 = Chave_Filtro(Detalhe_Pesquisa2), P3 = Chave_Filtro(Detalhe_Pesquisa3)
        Dim Inicio = Data_Inicial.Value.Date, Fim = Data_Final.Value.Date.AddDays(1)
        Dim Outros_Saida, Outros_Entrada As Boolean
        Dim Saidas = Tipos_Marcados("Saida", Outros_Saida), Entradas = Tipos_Marcados("Entrada", Outros_Entrada)
        Dim Todas = Saidas.Count = 0 AndAlso Entradas.Count = 0 AndAlso Not Outros_Saida AndAlso Not Outros_Entrada
        Dim Listados_Saida = Tipos_Listados("Saida"), Listados_Entrada = Tipos_Listados("Entrada")
        Dim Mostrar_Zero = Mostrar_Estoque_Menor_Igual_Zero, Sem_Estoque = Nao_Mostrar_Sem_Estoque, Ordem_Lista = Ordem, Inativar = Marcar_Inativos
        Dim Cadastrados = If(Nao_Mostrar_Cadastrados_A_Partir, Data_Cadastro_A_Partir, Nothing)
        Return Task.Run(
            Sub()
                Dim Entrada = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
                Dim Saida = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
                Dim Servico = CStr(Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
                Dim Vendas = Tipos_Operacoes("Operacoes_Saida_Venda"), Compras = Tipos_Operacoes("Operacoes_Entrada_Compra")
                Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
                    Dim Do_Fornecedor = Contexto.Set(Of Prod_Serv_Fornecedores)().Where(Function(F) F.Ordem_Cli_For = Fornecedor).Select(Function(F) F.Ordem_Prod_Serv)
                    Dim Produtos = (From P In Contexto.Set(Of Prod_Serv)().AsNoTracking()
                                    Where Not P.Inativo AndAlso P.Tipo <> Servico AndAlso (Fornecedor = 0 OrElse Do_Fornecedor.Contains(P.Ordem)) AndAlso
                                          (Classe = 0 OrElse P.Ordem_Classe = Classe) AndAlso (Subclasse = 0 OrElse P.Ordem_Subclasse = Subclasse) AndAlso
                                          (Grupo = 0 OrElse P.Ordem_Grupo = Grupo) AndAlso (Familia = 0 OrElse P.Ordem_Familia = Familia) AndAlso
                                          (Fabricante = 0 OrElse P.Ordem_Fabricante = Fabricante) AndAlso
                                          (P1 = 0 OrElse P.Ordem_Pesquisa1 = P1) AndAlso (P2 = 0 OrElse P.Ordem_Pesquisa2 = P2) AndAlso (P3 = 0 OrElse P.Ordem_Pesquisa3 = P3)
                                    Select P.Ordem, P.Codigo, P.Nome, P.Data_Cadastro).ToList()
                    Dim Itens = From I In Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking()
                                Join M In Contexto.Set(Of Movimento)() On I.Ordem_Movimento Equals M.Ordem
                                Join V In Contexto.Set(Of View_Movimento_Pesquisa)() On V.Ordem_Movimento Equals M.Ordem
                                Group Join O In Contexto.Set(Of Operacoes)() On V.Ordem_Operacao Equals O.Ordem Into Os = Group
                                From O In Os.DefaultIfEmpty()
                                Where Not I.Linha_Excluida AndAlso M.Ordem_Filial = Filial AndAlso Not M.Apagado AndAlso I.Ordem_Prod_Serv.HasValue
                                Select I.Ordem_Prod_Serv, I.Quantidade, I.Estoque_Efetivado, M.Entrada_Saida, M.Data, Tipo = If(O Is Nothing, V.Tipo, O.Tipo)
                    Dim Movimentados = New HashSet(Of Integer)(
                        (From X In Itens
                         Where X.Data >= Inicio AndAlso X.Data < Fim AndAlso
                               (Todas OrElse
                                (X.Entrada_Saida = Saida AndAlso (Saidas.Contains(X.Tipo) OrElse (Outros_Saida AndAlso Not Listados_Saida.Contains(X.Tipo)))) OrElse
                                (X.Entrada_Saida = Entrada AndAlso (Entradas.Contains(X.Tipo) OrElse (Outros_Entrada AndAlso Not Listados_Entrada.Contains(X.Tipo)))))
                         Select X.Ordem_Prod_Serv.Value).Distinct().ToList())
                    Dim Estoques = (From X In Itens Where X.Estoque_Efetivado <> 0
                                    Group By X.Ordem_Prod_Serv Into Estoque = Sum(If(X.Entrada_Saida = Entrada, X.Estoque_Efetivado, -X.Estoque_Efetivado))).
                                   ToDictionary(Function(E) E.Ordem_Prod_Serv.Value, Function(E) E.Estoque)
                    Dim Ultimas_Vendas = (From X In Itens Where X.Entrada_Saida = Saida AndAlso Vendas.Contains(X.Tipo)
                                          Group By X.Ordem_Prod_Serv Into Data = Max(X.Data)).ToDictionary(Function(U) U.Ordem_Prod_Serv.Value, Function(U) U.Data)
                    Dim Ultimas_Compras = (From X In Itens Where X.Entrada_Saida = Entrada AndAlso Compras.Contains(X.Tipo)
                                           Group By X.Ordem_Prod_Serv Into Data = Max(X.Data)).ToDictionary(Function(U) U.Ordem_Prod_Serv.Value, Function(U) U.Data)
                    Lista = Sem_Movimentacao(Produtos.Select(Function(P) New Linha_Produto_Sem_Movimentacao With {
                                                 .Ordem_Prod_Serv = P.Ordem, .Codigo = P.Codigo, .Produto = P.Nome, .Data_Cadastro = P.Data_Cadastro,
                                                 .Estoque = If(Estoques.ContainsKey(P.Ordem), Estoques(P.Ordem), 0D),
                                                 .Ultima_Venda = If(Ultimas_Vendas.ContainsKey(P.Ordem), Ultimas_Vendas(P.Ordem), Nothing),
                                                 .Ultima_Compra = If(Ultimas_Compras.ContainsKey(P.Ordem), Ultimas_Compras(P.Ordem), Nothing)}),
                                             Movimentados, Mostrar_Zero, Sem_Estoque, Cadastrados, Ordem_Lista)
                    If Inativar AndAlso Lista.Count > 0 Then
                        Dim Ordens = Lista.Select(Function(L) L.Ordem_Prod_Serv).ToList()
                        For Each Produto In Contexto.Set(Of Prod_Serv)().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
                            Produto.Inativo = True
                        Next
                        Contexto.SaveChanges()
                    End If
                End Using
            End Sub)
    End Function

    ''' <summary>Prints the products read, with their last sale and purchase when asked.</summary>
    Public Sub Imprimir()
        Dim Modelo As New Modelo_Relatorio("Produtos sem Movimentação")
        Modelo.Coluna("Codigo", "Código").Coluna("Produto", "Produto").Coluna("Estoque", "Estoque", "N3", True)
        If Mostrar_Ultima_Venda Then Modelo.Coluna("Ultima_Venda", "Última Venda", "dd/MM/yyyy")
        If Mostrar_Ultima_Compra Then Modelo.Coluna("Ultima_Compra", "Última Compra", "dd/MM/yyyy")
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Período", Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy"))
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Modelo.Filtro("Fabricante", Detalhe_Fabricante.Valor_Detalhe)
        Modelo.Filtro("Classe", Detalhe_Classe.Valor_Detalhe)
        Modelo.Filtro("Subclasse", Detalhe_SubClasse.Valor_Detalhe)
        Modelo.Filtro("Grupo", Detalhe_Grupos.Valor_Detalhe)
        Modelo.Filtro("Família", Detalhe_Familia.Valor_Detalhe)
        Modelo.Filtro(Pesquisa1, Detalhe_Pesquisa1.Valor_Detalhe)
        Modelo.Filtro(Pesquisa2, Detalhe_Pesquisa2.Valor_Detalhe)
        Modelo.Filtro(Pesquisa3, Detalhe_Pesquisa3.Valor_Detalhe)
        If Marcar_Inativos Then Modelo.Filtro("Produtos marcados como inativos", "Sim")
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
