Imports System.Runtime.CompilerServices
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of a movement search (sales, purchases, service orders), kept per branch, user and
''' screen: the period, the branch, customer/supplier, operation, seller and technician, the product,
''' and which movements are shown (stock or money effected or not, undone ones). Limpar_Propriedades
''' brings them back to the defaults; Salvar_Configuracoes keeps them for the next search.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Movimento
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao As New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Vendedor As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Tecnico As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The exit operation kinds (Operacoes.Tipo) each Tipo_Operacao_ filter stands for.</summary>
    Private Shared ReadOnly Tipos_Operacao_Saida As New Dictionary(Of String, Enumerador.Operacao_Saida) From {
        {"Venda", Enumerador.Operacao_Saida.Venda},
        {"Pre_Venda", Enumerador.Operacao_Saida.Pre_Venda},
        {"DAV", Enumerador.Operacao_Saida.Dav},
        {"DAV_OS", Enumerador.Operacao_Saida.DAV_OS},
        {"Transferencia", Enumerador.Operacao_Saida.Transferencia},
        {"Orcamento_Venda", Enumerador.Operacao_Saida.Orçamento_Venda},
        {"Venda_Entrega_Futura", Enumerador.Operacao_Saida.Entrega_Futura},
        {"Pedido_Venda", Enumerador.Operacao_Saida.Pedido_Venda},
        {"Reserva_Mercadorias", Enumerador.Operacao_Saida.Reserva},
        {"Consignacao", Enumerador.Operacao_Saida.Consignado},
        {"Devolucao_Produtos_Consignados", Enumerador.Operacao_Saida.Devolucao_Consignado},
        {"Venda_Produtos_Consignados", Enumerador.Operacao_Saida.Venda_Consignado},
        {"Devolucao_Fornecedor", Enumerador.Operacao_Saida.Saida_DEVCMP}}

    Public Sub New(Nome_Tela As String)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), Ordem_De(Ambiente.Usuario_Atual.Instancia), Nome_Tela, "", True)
        Carregar_Detalhes()
    End Sub

    Private Function Ler_Data(<CallerMemberName> Optional Campo As String = Nothing) As Date?
        Dim Valor = Valor_Campo(Campo)
        Dim Data As Date
        If Valor Is Nothing OrElse Not Date.TryParse(CStr(Valor), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Data) Then Return Nothing
        Return Data
    End Function

    Private Function Detalhes() As Dictionary(Of String, Detalhes_Sub_Tabela)
        Return New Dictionary(Of String, Detalhes_Sub_Tabela) From {
            {"Ordem_Cli_For", Detalhe_Cli_For}, {"Ordem_Operacao", Detalhe_Operacao}, {"Ordem_Vendedor", Detalhe_Vendedor},
            {"Ordem_Tecnico", Detalhe_Tecnico}, {"Ordem_Filial_Filtro", Detalhe_Filial}}
    End Function

    Private Sub Carregar_Detalhes()
        For Each D In Detalhes()
            Dim Ordem = Valor_Campo_Tipado(D.Key, 0)
            If Ordem = 0 Then D.Value.Inicializar() Else D.Value.Valor_Salvar = Ordem
        Next
    End Sub

    ''' <summary>The key a code field holds (0 when empty).</summary>
    Public Shared Function Ordem_Detalhe(Detalhe As Detalhes_Sub_Tabela) As Integer
        If Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar) Then Return 0
        Return CInt(Detalhe.Valor_Salvar)
    End Function

    ''' <summary>Keeps the filters (the code fields' keys included) for the next search.</summary>
    Public Sub Salvar_Configuracoes()
        For Each D In Detalhes()
            Valor_Campo(D.Key) = Ordem_Detalhe(D.Value)
        Next
        Gravar_Lista_Sync()
    End Sub

    ''' <summary>Empties the person, operation, seller, technician and branch chosen in the filter (a screen that reuses the controller starts without them).</summary>
    Public Sub Limpar_Detalhes()
        For Each D In Detalhes()
            D.Value.Inicializar()
        Next
    End Sub

    ''' <summary>Brings every filter back to its default: no period, no code, every movement shown.</summary>
    Public Sub Limpar_Propriedades()
        Data_Inicial = Nothing
        Data_Final = Nothing
        For Each D In Detalhes()
            D.Value.Inicializar()
        Next
        Ordem_Filial = 0 : Ordem_Prod_Serv = 0 : Ordem_Cor = 0 : Ordem_Tamanho = 0 : Ordem_Movimento_Desconsiderar = 0
        Estoque_Efetivado = True : Estoque_Nao_Efetivado = True
        Financeiro_Efetivado = True : Financeiro_Nao_Efetivado = True
        Desconsiderar_Saidas_Desefetivadas = False
        Somente_NFe_NFCe_Cupom_Fiscal = False : Somente_Nota_Ao_Consumidor = False
        Tipo_Normal = True : Tipo_Grade = True : Tipo_Lote = True : Tipo_Serie = True : Tipo_Edicao = True : Tipo_Servico = True
        Tipo_Operacao_Pedido_Compra = False
        For Each Tipo In Tipos_Operacao_Saida.Keys.Concat({"Ajuste_Estoque", "Gratis", "Entrega_VEF", "Outros"})
            CallByName(Me, "Tipo_Operacao_" & Tipo, CallType.Set, True)
        Next
        Observacao = "" : Valor = 0 : Comparacao_Valor = "Igual" : Ref_Interna = "" : Obs_Ref_Interna = ""
        Detalhe_1 = "" : Detalhe_2 = "" : Detalhe_3 = "" : Detalhe_4 = "" : Detalhe_5 = "" : Detalhe_6 = "" : Detalhe_7 = "" : Detalhe_8 = ""
    End Sub

    ''' <summary>
    ''' The movements of the search that meet the filters: Texto matches the number, the person's code
    ''' or name. The product filter reads the movements' items (Itens), the fiscal document filters their
    ''' documents (Documentos), the observation and value filters the movements themselves (Movimentos).
    ''' </summary>
    Public Function Filtrar(Consulta As IQueryable(Of View_Movimento_Pesquisa), Texto As String,
                            Optional Itens As IQueryable(Of View_Movimento_Prod_Serv) = Nothing,
                            Optional Documentos As IQueryable(Of Movimento_Documentos_Fiscais) = Nothing,
                            Optional Movimentos As IQueryable(Of Movimento) = Nothing) As IQueryable(Of View_Movimento_Pesquisa)
        If Not String.IsNullOrWhiteSpace(Texto) Then
            Dim T = Texto.Trim
            Consulta = Consulta.Where(Function(M) M.Numero = T OrElse M.Codigo = T OrElse M.Nome.Contains(T))
        End If
        If Data_Inicial.HasValue Then
            Dim Inicio = Data_Inicial.Value.Date
            Consulta = Consulta.Where(Function(M) M.Data >= Inicio)
        End If
        If Data_Final.HasValue Then
            Dim Fim = Data_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(M) M.Data < Fim)
        End If
        Dim Cli_For = Ordem_Detalhe(Detalhe_Cli_For)
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Cli_For = Cli_For)
        Dim Operacao = Ordem_Detalhe(Detalhe_Operacao)
        If Operacao <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Operacao = Operacao)
        Dim Vendedor = Ordem_Detalhe(Detalhe_Vendedor)
        If Vendedor <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Vendedor1 = Vendedor)
        Dim Tecnico = Ordem_Detalhe(Detalhe_Tecnico)
        If Tecnico <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Tecnico1 = Tecnico)
        Dim Filial = If(Ordem_Filial <> 0, Ordem_Filial, Ordem_Detalhe(Detalhe_Filial))
        If Filial <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Filial = Filial)
        If Not Estoque_Efetivado Then Consulta = Consulta.Where(Function(M) Not M.Estoque_Efetivado)
        If Not Estoque_Nao_Efetivado Then Consulta = Consulta.Where(Function(M) M.Estoque_Efetivado)
        If Not Financeiro_Efetivado Then Consulta = Consulta.Where(Function(M) Not M.Financeiro_Efetivado)
        If Not Financeiro_Nao_Efetivado Then Consulta = Consulta.Where(Function(M) M.Financeiro_Efetivado)
        If Desconsiderar_Saidas_Desefetivadas Then Consulta = Consulta.Where(Function(M) Not M.Desefetivado)
        Dim Desconsiderar = Ordem_Movimento_Desconsiderar
        If Desconsiderar <> 0 Then Consulta = Consulta.Where(Function(M) M.Ordem_Movimento <> Desconsiderar)
        Dim Produto = Ordem_Prod_Serv, Cor = Ordem_Cor, Tamanho = Ordem_Tamanho
        If Produto <> 0 AndAlso Itens IsNot Nothing Then
            Consulta = Consulta.Where(Function(M) Itens.Any(Function(I) I.Ordem_Movimento = M.Ordem_Movimento AndAlso Not I.Linha_Excluida AndAlso If(I.Ordem_Prod_Serv, 0) = Produto AndAlso
                                                                (Cor = 0 OrElse I.Ordem_Cor = Cor) AndAlso (Tamanho = 0 OrElse I.Ordem_Tamanho = Tamanho)))
        End If
        If Movimentos IsNot Nothing Then
            ' The observation, reference and value filters narrow the movements, then one subquery keeps the search's rows among them.
            Dim Texto_Observacao = If(Observacao, "").Trim, Referencia = If(Ref_Interna, "").Trim, Obs_Ref = If(Obs_Ref_Interna, "").Trim, Valor_Movimento = Valor
            Dim Filtrados = Movimentos
            If Texto_Observacao <> "" Then Filtrados = Filtrados.Where(Function(Mv) Mv.Observacao.Contains(Texto_Observacao))
            If Referencia <> "" Then Filtrados = Filtrados.Where(Function(Mv) Mv.Documento.Contains(Referencia))
            If Obs_Ref <> "" Then Filtrados = Filtrados.Where(Function(Mv) Mv.Observacao.Contains(Obs_Ref) OrElse Mv.Documento.Contains(Obs_Ref))
            If Valor_Movimento <> 0 Then
                Select Case Comparacao_Valor
                    Case "Todos"
                    Case "Superior" : Filtrados = Filtrados.Where(Function(Mv) Mv.Preco_Final_Somado > Valor_Movimento)
                    Case "Inferior" : Filtrados = Filtrados.Where(Function(Mv) Mv.Preco_Final_Somado < Valor_Movimento)
                    Case Else : Filtrados = Filtrados.Where(Function(Mv) Mv.Preco_Final_Somado = Valor_Movimento)
                End Select
            End If
            If Filtrados IsNot Movimentos Then Consulta = Consulta.Where(Function(M) Filtrados.Any(Function(Mv) Mv.Ordem = M.Ordem_Movimento))
        End If
        If Documentos IsNot Nothing AndAlso (Somente_NFe_NFCe_Cupom_Fiscal OrElse Somente_Nota_Ao_Consumidor) Then
            Dim Modelos = If(Somente_Nota_Ao_Consumidor, {Classe_Movimento_Documentos_Fiscais.Modelo_Nota_Consumidor}, {"55", "65", Classe_Movimento_Documentos_Fiscais.Modelo_Cupom_Fiscal}).ToList()
            Consulta = Consulta.Where(Function(M) Documentos.Any(Function(D) D.Ordem_Movimento = M.Ordem_Movimento AndAlso Modelos.Contains(D.Modelo)))
        End If
        ' Purchase orders are entries: an exit search (the exchange's, which turns every Tipo_Operacao_ filter on) keeps its exits.
        If Tipo_Operacao_Pedido_Compra Then
            Dim Pedido_Compra = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Pedido_Compra))
            Dim Entrada = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Entrada))
            Consulta = Consulta.Where(Function(M) M.Tipo = Pedido_Compra OrElse M.Entrada_Saida <> Entrada)
        End If
        Dim Excluidos As New List(Of String)
        Dim Incluidos As New List(Of String)
        For Each Tipo In Tipos_Operacao_Saida
            Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo.Value))
            If CBool(CallByName(Me, "Tipo_Operacao_" & Tipo.Key, CallType.Get)) Then Incluidos.Add(Codigo) Else Excluidos.Add(Codigo)
        Next
        ' Stock adjustments, free goods and VEF deliveries have no kind of their own among the exit
        ' operations: leaving any of them out keeps only the kinds chosen above.
        If Not (Tipo_Operacao_Outros AndAlso Tipo_Operacao_Ajuste_Estoque AndAlso Tipo_Operacao_Gratis AndAlso Tipo_Operacao_Entrega_VEF) Then
            Consulta = Consulta.Where(Function(M) Incluidos.Contains(M.Tipo))
        ElseIf Excluidos.Count > 0 Then
            Consulta = Consulta.Where(Function(M) Not Excluidos.Contains(M.Tipo))
        End If
        Return Consulta
    End Function

    Public Property Data_Inicial As Date?
        Get
            Return Ler_Data()
        End Get
        Set(value As Date?)
            Gravar(value)
        End Set
    End Property

    Public Property Data_Final As Date?
        Get
            Return Ler_Data()
        End Get
        Set(value As Date?)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the movement's observation must hold (empty: any).</summary>
    Public Property Observacao As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The movement's total (Preco_Final_Somado; 0: any), compared as Comparacao_Valor says.</summary>
    Public Property Valor As Decimal
        Get
            Return Ler(0D)
        End Get
        Set(value As Decimal)
            Gravar(value)
        End Set
    End Property

    ''' <summary>How the total is compared with Valor: Igual, Superior, Inferior, or Todos (not at all).</summary>
    Public Property Comparacao_Valor As String
        Get
            Return Ler("Igual")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the movement's internal reference (Documento) must hold (empty: any).</summary>
    Public Property Ref_Interna As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the movement's observation or internal reference must hold (empty: any): the one box of the sales search's header for both.</summary>
    Public Property Obs_Ref_Interna As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property Ordem_Filial As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property Ordem_Prod_Serv As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property Ordem_Cor As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property Ordem_Tamanho As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property Ordem_Movimento_Desconsiderar As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property ULTIMO_LAYOUT_UTILIZADO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property Estoque_Efetivado As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Estoque_Nao_Efetivado As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Financeiro_Efetivado As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Financeiro_Nao_Efetivado As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Normal As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Grade As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Lote As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Serie As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Edicao As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Servico As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Desconsiderar_Saidas_Desefetivadas As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Somente_NFe_NFCe_Cupom_Fiscal As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Somente_Nota_Ao_Consumidor As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Pedido_Compra As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Venda_Entrega_Futura As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Habilita_Trocar_Efetivacao_Estoque As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Habilitar_Troca_Cli_For As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Habilitar_Troca_Operacao As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property
    ''' <summary>Text the service order's detail 1 must hold (service order searches).</summary>
    Public Property Detalhe_1 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 2 must hold (service order searches).</summary>
    Public Property Detalhe_2 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 3 must hold (service order searches).</summary>
    Public Property Detalhe_3 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 4 must hold (service order searches).</summary>
    Public Property Detalhe_4 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 5 must hold (service order searches).</summary>
    Public Property Detalhe_5 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 6 must hold (service order searches).</summary>
    Public Property Detalhe_6 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 7 must hold (service order searches).</summary>
    Public Property Detalhe_7 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Text the service order's detail 8 must hold (service order searches).</summary>
    Public Property Detalhe_8 As String
        Get
            Return Ler("")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Venda As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Pre_Venda As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_DAV As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_DAV_OS As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Transferencia As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Orcamento_Venda As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Pedido_Venda As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Reserva_Mercadorias As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Consignacao As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Devolucao_Produtos_Consignados As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Venda_Produtos_Consignados As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Devolucao_Fornecedor As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Ajuste_Estoque As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Gratis As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Entrega_VEF As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_Operacao_Outros As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

End Class
