' Provides the shared filter panel of a movement search screen: client/supplier, seller, product,
' operation, branch, value, date and text filters, with derived classes only supplying the
' operation-type grid. The panel finds its hosting search screen through Tela_Pai and reads and
' writes all filter values on that screen's Controlador.Controlador_Filtros. The client, seller
' and product lookups each build a fresh Tela_Busca_Simples on every magnifier click, set its
' filters and open it. The result comes back through Terminou_Pesquisa handlers that copy code,
' name and order into the filter details. On Loaded the product/grade filter saved as order
' numbers is turned back into a product code for display, the reverse of what Linha_DetalheChanged
' writes.
Imports System.Windows

''' <summary>
''' Derived classes fix the controller and edit-screen types so that Tela_Pai can be found as the
''' exact closed generic search screen that hosts this panel.
''' </summary>
Public MustInherit Class UC_Movimento_Busca_Filtro_Basico(Of Tipo_Controlador As {S9_Classes.Classe_Movimento, S9_Classe_Dados.IClasse_Dados_Busca_Simples, New}, Tipo_Tela As {MovementScreenBase, ITela_Edicao_Local, New})
    Inherits MovimentoBuscaFiltroBasico
    ''' <summary>
    ''' Runs from the base constructor, so an override executes before the derived class's own
    ''' constructor body and must not depend on fields set there.
    ''' </summary>
    Protected MustOverride Sub Inicializa_Grid_Tipos_Operacoes()

    ''' <summary>
    ''' Walks up the visual tree to the hosting search screen; the type arguments must match the
    ''' host exactly or the lookup yields Nothing.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)
        Get
            ' The Static local keeps its value per instance between calls, so the tree walk is
            ' done once per control after it first succeeds.
            Static _Tela_Pai As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela)

            ' While the panel is not yet in a visual tree the walk returns Nothing and is retried
            ' on the next access, so callers such as the Loaded handler must check for Nothing.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Movimento, S9_Classe_Dados.View_Movimento_Pesquisa, Tipo_Controlador, Tipo_Tela))(Me, Nothing)
            End If

            Return _Tela_Pai
        End Get
    End Property
    Protected WithEvents _Tela_Busca_Vendedor As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)
    Protected WithEvents _Tela_Busca_Cliente_Fornecedor As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)
    Protected WithEvents _Tela_Busca_Prod_Serv As Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)

    ''' <summary>
    ''' WithEvents so the Linha_DetalheChanged handler below follows the instance created lazily by
    ''' the property.
    ''' </summary>
    Private WithEvents _Detalhe_Prod_Serv As Detalhe_Prod_Serv
    Public ReadOnly Property Detalhe_Prod_Serv As Detalhe_Prod_Serv
        Get
            If _Detalhe_Prod_Serv Is Nothing Then
                ' Created on first access and tied to the Busca_Prod_Serv text box, so every later
                ' call to Codigo, Inicializar or Busca_Grade acts on this single instance.
                _Detalhe_Prod_Serv = New Detalhe_Prod_Serv(Busca_Prod_Serv, "Estilo_Borda_Externa_Movimento", "Estilo_Expander_Busca_Movimento", False, True)
            End If


            Return _Detalhe_Prod_Serv
        End Get
    End Property
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Called after InitializeComponent so the override can reach the named XAML elements.
        Inicializa_Grid_Tipos_Operacoes()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Needs _Tela_Busca_Vendedor already built; Busca_Vendedor_Clicou_Lupa calls this after
    ''' constructing the screen and before opening it.
    ''' </summary>
    Protected Overridable Sub Prepara_Filtros_Vendedor()
        ' Replaces the filter controller on every call, so options chosen in an earlier seller
        ' search do not carry over.
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro = New S9_Classes.Classe_Configuracoes_Filtros_Funcionarios(False)

        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Vendedor = False
        _Tela_Busca_Vendedor.Controlador.Controlador_Filtro.Tecnico = False
    End Sub
    ''' <summary>
    ''' Needs _Tela_Busca_Cliente_Fornecedor already built; it replaces the whole filter controller
    ''' with a new one each time the search opens.
    ''' </summary>
    Protected Overridable Sub Prepara_Filtros_Cli_For()
        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro = New S9_Classes.Classe_Configuracoes_Filtros_Cli_For(True, "Cli_For")

        _Tela_Busca_Cliente_Fornecedor.Controlador.Controlador_Filtro.Envia_Propriedade_Alterada("")
    End Sub

    Protected Overridable Sub Prepara_Filtros_Prod_Serv()


        ' Acts on the filter controller the product search screen was built with;
        ' Busca_Prod_Serv_Clicou_Lupa calls this before attaching handlers and opening the screen.
        With _Tela_Busca_Prod_Serv.Controlador.Controlador_Filtro
            ' Clears first so the type flags and page size below are the only values set
            ' afterward.
            .Limpar_Propriedades()

            .Tipo_Serie = True
            .Tipo_Normal = True
            .Tipo_Lote = True
            .Tipo_Grade = True
            .Tipo_Edicao = True
            .Tipo_Servico = True

            ' Three records per page for the product lookup.
            .Registros_Pagina = 3

        End With

    End Sub

    ''' <summary>
    ''' Resets the host's filters, then sets the branch filter to the current branch's Ordem, so
    ''' after a clear the branch is preset rather than empty; the product detail is reset to match.
    ''' </summary>
    Public Overridable Sub Limpar_Propriedades()

        With Tela_Pai.Controlador
            .Controlador_Filtros.Limpar_Propriedades()

            .Controlador_Filtros.Detalhe_Filial.Valor_Salvar = S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem


        End With

        ' Resets the product detail object, which keeps its own code separate from
        ' Controlador_Filtros.
        Detalhe_Prod_Serv.Inicializar()
    End Sub
    ''' <summary>
    ''' Rebuilds the product shown in the detail from the three order numbers kept in the filters,
    ''' which _Detalhe_Prod_Serv_Linha_DetalheChanged writes.
    ''' </summary>
    Private Sub UC_Movimento_Busca_Filtro_Basico_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        If Tela_Pai IsNot Nothing Then
            Dim db As S9_Classe_Dados.S9DbContext


            ' The context is opened before Try, so if Conectar throws there is nothing to dispose
            ' and the exception leaves the handler.
            db = S9_Classe_Dados.S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Try

            Dim Ordem_Cor = Tela_Pai.Controlador.Controlador_Filtros.Ordem_Cor
            Dim Ordem_Tamanho = Tela_Pai.Controlador.Controlador_Filtros.Ordem_Tamanho
            Dim Ordem_Prod_Serv = Tela_Pai.Controlador.Controlador_Filtros.Ordem_Prod_Serv

            ' Both colour and size must be positive to count as a grade item; for example
            ' Ordem_Cor = 2 and Ordem_Tamanho = 0 takes the Else branch and looks up the plain
            ' product by Ordem_Prod_Serv alone.
            If Ordem_Cor > 0 AndAlso Ordem_Tamanho > 0 Then

                ' Matches colour, size and product order together; FirstOrDefault leaves Codigo
                ' Nothing when no grade row matches.
                Detalhe_Prod_Serv.Codigo = (From P In db.Set(Of S9_Classe_Dados.Prod_Serv_Grade)() Where (P.Ordem_Cor = Ordem_Cor And P.Ordem_Tamanho = Ordem_Tamanho And P.Ordem_Prod_Serv = Ordem_Prod_Serv) Select P.Codigo).FirstOrDefault
            Else

                ' Also used when no product is set; if no Prod_Serv row has that Ordem, Codigo
                ' becomes Nothing.
                Detalhe_Prod_Serv.Codigo = (From P In db.Set(Of S9_Classe_Dados.Prod_Serv)() Where (P.Ordem = Ordem_Prod_Serv) Select P.Codigo).FirstOrDefault
            End If
            Finally
                ' Runs whether or not a query throws, so the context is always released once it
                ' has been opened.
                db.Dispose()
            End Try

        End If


    End Sub

    ''' <summary>
    ''' Builds a new client/supplier search on every click; its Terminou_Pesquisa is handled through
    ''' the WithEvents field, so the new instance is wired as soon as the field is assigned.
    ''' </summary>
    Private Sub Busca_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Cliente.Clicou_Lupa
        Dim _Filtro As New CustomerSupplierSearchFilterView

        ' _Filtro is kept in a local so its Save and Clear buttons can be hidden below, before the
        ' screen opens.
        _Tela_Busca_Cliente_Fornecedor = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Cli_For, S9_Classe_Dados.Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)(Label_Titulo_Cli_For.Text & " - Busca", {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", _Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.All, New S9_Classes.Classe_Cli_For(True, False), Nothing, Nothing, "", Nothing)

        ' Alterou_Template has no Handles clause, so it is attached explicitly to each new
        ' instance.
        AddHandler _Tela_Busca_Cliente_Fornecedor.Alterou_Template, AddressOf _Tela_Busca_Cliente_Fornecedor_Alterou_Template

        ' Photos are searched only when the screen starts in the full template; later template
        ' changes are tracked by the Alterou_Template handler.
        _Tela_Busca_Cliente_Fornecedor.Controlador.Pesquisar_Fotos = (_Tela_Busca_Cliente_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With Tela_Pai.Controlador
            ' On the carrier outgoing screen the client filter is shown without its Save and Clear
            ' buttons.
            If .Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Saida_Transportadora Then
                _Filtro.B_Gravar.Visibility = Visibility.Collapsed
                _Filtro.B_Limpar.Visibility = Visibility.Collapsed
            End If
        End With


        ' Must follow construction, because it replaces the filter controller of the screen just
        ' built.
        Prepara_Filtros_Cli_For()

        ' Opens the lookup anchored on Busca_Cliente and seeded with its current text.
        _Tela_Busca_Cliente_Fornecedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Cliente, Busca_Cliente.Text, New Thickness(10), Busca_Cliente, False, True, True, True, True)


    End Sub

    ''' <summary>
    ''' Same sequence as the client lookup: build, attach the template handler, prepare filters,
    ''' open.
    ''' </summary>
    Private Sub Busca_Vendedor_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Vendedor.Clicou_Lupa

        _Tela_Busca_Vendedor = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Funcionarios, S9_Classe_Dados.Funcionarios, S9_Classes.Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca", {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.All, New S9_Classes.Classe_Funcionarios(True, False), Nothing, Nothing, "", Nothing)

        AddHandler _Tela_Busca_Vendedor.Alterou_Template, AddressOf _Tela_Busca_Vendedor_Alterou_Template

        Prepara_Filtros_Vendedor()

        _Tela_Busca_Vendedor.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Vendedor, Busca_Vendedor.Text, New Thickness(10), Busca_Vendedor, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Copies the chosen client/supplier into the filter detail: Valor_Chave gets Codigo,
    ''' Valor_Detalhe gets Nome and Valor_Salvar gets Ordem.
    ''' </summary>
    Private Sub _Tela_Busca_Cliente_Fornecedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Tela_Busca_Cliente_Fornecedor.Terminou_Pesquisa

        With Tela_Pai.Controlador
            ' The three values are written while Desabilita_Buscas is True, and it is set back to
            ' False only after all three are in place.
            .Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = True

            ' A cancelled search clears the filter to key 0, empty text and order 0 instead of
            ' keeping the earlier choice.
            If Cancelado = True Then

                .Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = 0
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = ""
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = 0
            Else
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Chave = Entidade_Selecionada.Codigo
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Detalhe = Entidade_Selecionada.Nome
                .Controlador_Filtros.Detalhe_Cli_for.Valor_Salvar = Entidade_Selecionada.Ordem
            End If

            .Controlador_Filtros.Detalhe_Cli_for.Desabilita_Buscas = False
        End With

    End Sub

    ''' <summary>
    ''' Same pattern as the client/supplier result, applied to the seller filter detail.
    ''' </summary>
    Private Sub _Tela_Busca_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Tela_Busca_Vendedor.Terminou_Pesquisa

        With Tela_Pai.Controlador
            .Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = True

            If Cancelado = True Then

                .Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = 0
                .Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = ""
                .Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = 0
            Else

                .Controlador_Filtros.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
                .Controlador_Filtros.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Nome
                .Controlador_Filtros.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem

            End If

            .Controlador_Filtros.Detalhe_Vendedor.Desabilita_Buscas = False
        End With

    End Sub

    ''' <summary>
    ''' The title defaults to outgoing and switches to incoming only when the host's movement
    ''' direction is Entrada.
    ''' </summary>
    Private Sub Busca_Operacao_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Operacao.Clicou_Lupa

        Dim _Titulo = "Operações de Saída - Busca"

        With Tela_Pai.Controlador

            If .Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada Then
                _Titulo = "Operações de Entrada - Busca"
            End If

            ' On the service invoice screen the list is limited to the two service invoice
            ' operation types by comparing each operation's Tipo with their enum codes.
            If .Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.Nota_Servico_Fiscal Then

                Dim _Tipos As New List(Of String)({JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Nota_Servico_Fiscal_Eletronica), JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.Nota_Servico_Fiscal_Normal)})

                .Controlador_Filtros.Detalhe_Operacao.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, _Titulo, Busca_Operacao, Nothing, Busca_Operacao.Text, Nothing, Function(A) _Tipos.Contains(A.Tipo), Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

            Else
                ' All other screens pass no predicate, so every operation is offered.
                .Controlador_Filtros.Detalhe_Operacao.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, _Titulo, Busca_Operacao, Nothing, Busca_Operacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
            End If
        End With

    End Sub

    Private Sub Busca_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Filial.Clicou_Lupa

        With Tela_Pai.Controlador
            ' The predicate A.Codigo > 0 leaves out any branch whose code is zero or negative.
            .Controlador_Filtros.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Filiais - Busca", Busca_Filial, Nothing, Busca_Filial.Text, Nothing, Function(A) A.Codigo > 0, Nothing, "", Nothing, Nothing, New Thickness, Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
        End With




    End Sub

    ''' <summary>
    ''' Stores the selected product's order, colour and size in the filters; the Loaded handler
    ''' reverses this to restore the code.
    ''' </summary>
    Private Sub _Detalhe_Prod_Serv_Linha_DetalheChanged() Handles _Detalhe_Prod_Serv.Linha_DetalheChanged
        With Tela_Pai.Controlador
            .Controlador_Filtros.Ordem_Prod_Serv = Detalhe_Prod_Serv.Linha_Detalhe.Ordem
            .Controlador_Filtros.Ordem_Cor = Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Cor
            .Controlador_Filtros.Ordem_Tamanho = Detalhe_Prod_Serv.Linha_Detalhe.Ordem_Tamanho
        End With
    End Sub

    ''' <summary>
    ''' Unlike the other lookups, Terminou_Pesquisa is attached with AddHandler here, because no
    ''' handler method declares Handles for this field.
    ''' </summary>
    Private Sub Busca_Prod_Serv_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Prod_Serv.Clicou_Lupa
        _Tela_Busca_Prod_Serv = New Tela_Busca_Simples(Of S9_Classe_Dados.S9DbContext, S9_Classe_Dados.Prod_Serv, S9_Classe_Dados.Prod_Serv_Busca, S9_Classes.Classe_ProdServ, Tela_ProdServ)("Produtos e Serviços - Busca", {"Busca_Simples_ProdServ", "Busca_Media_ProdServ", "Busca_Completa_ProdServ"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_ProdServ_Busca_Filtro, Nothing, Nothing, False, False, New UC_ProdServ_Filtro_Texto_Adicional, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.All, New S9_Classes.Classe_ProdServ(False, False), Nothing, Nothing, "", Nothing)
        Prepara_Filtros_Prod_Serv()

        AddHandler _Tela_Busca_Prod_Serv.Terminou_Pesquisa, AddressOf _Tela_Busca_Prod_Serv_Terminou_Pesquisa

        AddHandler _Tela_Busca_Prod_Serv.Alterou_Template, AddressOf _Tela_Busca_Prod_Serv_Alterou_Template

        _Tela_Busca_Prod_Serv.Abrir_Selecao(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Prod_Serv, Busca_Prod_Serv.Text, New Thickness, Busca_Prod_Serv, False, True, True, True, True)

    End Sub

#Region "PreviewKeyDown"

    ''' <summary>
    ''' Handled is set True up front and set back to False in Case Else, so only Tab is swallowed;
    ''' because this is the tunnelling preview event, the text box never receives it.
    ''' </summary>
    Private Sub Busca_Cliente_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Cliente.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Input.Key.Tab
                ' Focus moves from the host's search expander to its next element, and the menu
                ' item is then unchecked to close the submenu.
                CType(Tela_Pai.Expander_Buscar, FrameworkElement).MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

                M_Cliente.IsChecked = False

            Case Else
                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Up opens the grade picker for the current product; Tab leaves the field as in the other
    ''' handlers; every other key passes through.
    ''' </summary>
    Private Sub Busca_Prod_Serv_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Prod_Serv.PreviewKeyDown

        e.Handled = True

        Select Case e.Key

            Case Input.Key.Up
                Detalhe_Prod_Serv.Busca_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Prod_Serv, Busca_Prod_Serv, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)

            Case Input.Key.Tab
                CType(Tela_Pai.Expander_Buscar, FrameworkElement).MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

                M_Prod_Serv.IsChecked = False
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' The control's own up-arrow event opens the same grade picker as the Up key above.
    ''' </summary>
    Private Sub Busca_Prod_Serv_Seta_Cima(sender As Object, e As JaltaRioControls.Seta_CimaEventArgs) Handles Busca_Prod_Serv.Seta_Cima
        Detalhe_Prod_Serv.Busca_Grade(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, Busca_Prod_Serv, Busca_Prod_Serv, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
    End Sub

    ''' <summary>
    ''' Same Tab handling as Busca_Cliente, closing the operation submenu.
    ''' </summary>
    Private Sub Busca_Operacao_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Operacao.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Input.Key.Tab
                CType(Tela_Pai.Expander_Buscar, FrameworkElement).MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

                M_Operacao.IsChecked = False

            Case Else
                e.Handled = False
        End Select


    End Sub

    ''' <summary>
    ''' Same Tab handling, closing the branch submenu.
    ''' </summary>
    Private Sub Busca_Filial_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Filial.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Input.Key.Tab
                CType(Tela_Pai.Expander_Buscar, FrameworkElement).MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

                M_Filial.IsChecked = False

            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Same Tab handling, closing the seller submenu.
    ''' </summary>
    Private Sub Busca_Vendedor_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs) Handles Busca_Vendedor.PreviewKeyDown
        e.Handled = True

        Select Case e.Key
            Case Input.Key.Tab
                CType(Tela_Pai.Expander_Buscar, FrameworkElement).MoveFocus(New Input.TraversalRequest(Input.FocusNavigationDirection.Next))

                M_Vendedor.IsChecked = False

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

#Region "SubMenu"
    ''' <summary>
    ''' Pushes the typed text to its binding source when the submenu closes; the Text property must
    ''' be bound, or GetBindingExpression returns Nothing and the call throws.
    ''' </summary>
    Private Sub M_Cliente_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Cliente.SubmenuClosed
        CType(Busca_Cliente, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Ref_Interna_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Ref_Interna.SubmenuClosed
        CType(Ref_Interna, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Observacao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Observacao.SubmenuClosed
        CType(Observacao, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub M_Operacao_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Operacao.SubmenuClosed
        CType(Busca_Operacao, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub
    Private Sub M_Filial_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Filial.SubmenuClosed
        CType(Busca_Filial, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Valor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Valor.SubmenuClosed
        ' Valor is a numeric box, so its Valor property is pushed instead of Text.
        CType(Valor, FrameworkElement).GetBindingExpression(JaltaRioControls.JaltaRioTextBoxNumerico.ValorProperty).UpdateSource()
    End Sub

    Private Sub M_Vendedor_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Vendedor.SubmenuClosed
        CType(Busca_Vendedor, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()
    End Sub

    Private Sub M_Prod_Serv_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Prod_Serv.SubmenuClosed
        CType(Busca_Prod_Serv, FrameworkElement).GetBindingExpression(Controls.TextBox.TextProperty).UpdateSource()


        ' When no product code is left after the text is pushed, for example after the user
        ' empties the field, the detail is reset so no stale product remains.
        If String.IsNullOrEmpty(Detalhe_Prod_Serv.Codigo) Then
            Detalhe_Prod_Serv.Inicializar()
        End If

    End Sub


    ''' <summary>
    ''' Both ends of the period are refreshed when the date submenu closes.
    ''' </summary>
    Private Sub M_Data_SubmenuClosed(sender As Object, e As RoutedEventArgs) Handles M_Data.SubmenuClosed
        Periodo_Inicio.Atualiza_Data()
        Periodo_Fim.Atualiza_Data()

    End Sub

#End Region


#Region "Botoes"
    Private Sub B_Gravar_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar.Click
        ' Saves the current filter values held by the host's filter controller.
        Tela_Pai.Controlador.Controlador_Filtros.Salvar_Configuracoes()

    End Sub

    ''' <summary>
    ''' Calls the overridable Limpar_Propriedades, so a derived override also applies to this
    ''' button.
    ''' </summary>
    Private Sub B_Limpar_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar.Click
        Limpar_Propriedades()
    End Sub

    Private Sub _Tela_Busca_Cliente_Fornecedor_Alterou_Template(send As Object, Nome_Template As String)
        ' Photos are on only in the full client/supplier template and off in any other.
        Me._Tela_Busca_Cliente_Fornecedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    Private Sub _Tela_Busca_Vendedor_Alterou_Template(send As Object, Nome_Template As String)
        ' Photos turn on only for a template named Busca_Completa_Funcionarios; switching to
        ' Busca_Media_Funcionarios, for example, sets the flag to False.
        Me._Tela_Busca_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
    End Sub

    ''' <summary>
    ''' Only a completed search that returns an entity changes the product; a cancel or a Nothing
    ''' result leaves the current Codigo as it was.
    ''' </summary>
    Private Sub _Tela_Busca_Prod_Serv_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Prod_Serv_Busca)

        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then

                Exit Sub

            End If

            Detalhe_Prod_Serv.Codigo = Entidade_Selecionada.Codigo

        End If


    End Sub

    ''' <summary>
    ''' Entering the full template turns photos on and runs the search again so the results include
    ''' them; other templates leave the flag unchanged, unlike the client and seller handlers.
    ''' </summary>
    Private Sub _Tela_Busca_Prod_Serv_Alterou_Template(send As Object, Nome_Template As String)
        If Nome_Template = "Busca_Completa_ProdServ" Then

            Me._Tela_Busca_Prod_Serv.Controlador.Pesquisar_Fotos = True


            Me._Tela_Busca_Prod_Serv.Buscar_Clicou_Lupa()
        End If

    End Sub

#End Region


End Class
