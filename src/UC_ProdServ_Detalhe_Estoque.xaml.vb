' Shows the stock of one product or service per branch, in a grid bound to a
' Classe_ProdServ_Detalhe_Estoque controller that the constructor creates and sets as DataContext.
' The first Loaded event runs the controller's search. It then hides the columns the user's
' permissions rule out, and the colour, size or edition columns that do not fit the product type.
' A cell button in a quantity column first runs a controller query for that row's branch and
' variant, then slides in a UC_ProdServ_Detalhe_Estoque_Tipos screen over Tela_Raiz/Tela_Em_Si.
' For lot-tracked medicines and vehicles, a button or F4 opens a lot or serial search for the
' selected branch, and Escape or the back button hides the control through Callback.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Ambiente
Imports System.Data.Entity
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Public Class ProdServStockView

#Region " Atributos "

    ''' <summary>
    ''' Product whose stock is shown; its Tipo drives which buttons and columns appear, and its
    ''' Ordem and decimal places feed every search.
    ''' </summary>
    Private _Prod_Serv As IProd_Serv
    Private _Controlador As Classe_ProdServ_Detalhe_Estoque
    ''' <summary>
    ''' The controller is created once in the constructor and is also the DataContext, so XAML
    ''' bindings and code share the same instance.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_ProdServ_Detalhe_Estoque
        Get
            Return _Controlador
        End Get
    End Property


    Private _Callback As Animacoes.Opacidade_CallBack
    ''' <summary>
    ''' Handed to Modulo_Animacoes.Ocultar_Tela when the control is closed, so the caller can react
    ''' after the hide animation; it may be left unset.
    ''' </summary>
    Public Property Callback As Animacoes.Opacidade_CallBack
        Get
            Return _Callback
        End Get
        Set(value As Animacoes.Opacidade_CallBack)
            _Callback = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 and is only replaced when the constructor receives a non-zero style; it is
    ''' passed on as Borda_Fundo to the lot and serial search screens so they match this module's
    ''' look.
    ''' </summary>
    Private _Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = 0

#End Region

#Region " Construtor "

    Public Sub New(
              ByVal Prod_Serv As IProd_Serv,
            Optional Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos = Nothing)

        ' Esta chamada é necessária pelo Windows Form Designer.
        InitializeComponent()

        _Prod_Serv = Prod_Serv

        ' For an enum parameter, Nothing means the zero value, so a style is looked up only when a
        ' non-zero Estilo_Borda_Fundo_Modulos is passed.
        If Borda_Fundo_Modulo <> Nothing Then

            _Borda_Fundo_Modulo = Borda_Fundo_Modulo
            ' The enum member's name is the resource key inside Bordas_Shapes.xaml, so renaming a
            ' member without renaming its resource loses the style.
            Dim SubTela As Object = Dicionario_Recursos("/S9_Recursos;component/Bordas_Shapes.xaml", Ex_Enumeradores.Ler_Nome(Borda_Fundo_Modulo))

            ' The ResourceDictionary indexer gives Nothing for an unknown key, in which case the
            ' border keeps its XAML style.
            If SubTela IsNot Nothing Then
                Borda_Externa.Style = SubTela
            End If

        End If
        ' The Lotes and Séries buttons are only made visible here, one per product type; other
        ' types keep whatever visibility the markup gives them.
        If _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Medicamento_Lote) Then
            B_Lotes.Visibility = Windows.Visibility.Visible
        ElseIf _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Veiculo) Then
            B_Series.Visibility = Windows.Visibility.Visible
        End If

        Nome_Prod_Serv.Text = _Prod_Serv.Nome

        ' The controller is only created here; its search is deferred to the Loaded handler, so
        ' the grid is empty until the control is shown.
        _Controlador = New Classe_ProdServ_Detalhe_Estoque()

        Me.DataContext = _Controlador


    End Sub

#End Region

#Region " Metodos "



#End Region

#Region " Tratamento de Teclas/ Menu Contexto "

    ''' <summary>
    ''' Marks the event handled up front and clears it only for keys other than Escape and F4, so
    ''' those two keys are consumed even when the target button is disabled or the type has no F4
    ''' action.
    ''' </summary>
    Private Sub UC_ProdServ_Detalhe_Estoque_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        If e.Key = Key.Escape Then

            If B_Voltar.IsEnabled Then B_Voltar_Click()

        ElseIf e.Key = Key.F4 Then

            ' F4 goes to the lot or serial search according to the product type, matching the
            ' button made visible in the constructor; the IsEnabled checks keep the key from
            ' bypassing a disabled button.
            If _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Medicamento_Lote) Then
                If B_Lotes.IsEnabled Then B_Lotes_Click()
            ElseIf _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Veiculo) Then
                If B_Series.IsEnabled Then B_Series_Click()
            End If
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region " Operações "

    ''' <summary>
    ''' Loads a compiled XAML ResourceDictionary by relative pack URI and returns the entry stored
    ''' under the given key.
    ''' </summary>
    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String) As Object

        Dim Uri As New Uri(url, UriKind.Relative)
        Dim ResourceDict As ResourceDictionary = Windows.Application.LoadComponent(Uri)

        Dim retorno As New Object
        retorno = ResourceDict(item)

        Return retorno

    End Function

    Private Sub UC_ProdServ_Detalhe_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method lives once per instance, so each new control runs
        ' its search once even though Loaded can fire again when the control re-enters the visual
        ' tree.
        Static Ja_Carregado As Boolean

        ' Focus is set on every Loaded, before the once-only guard, so Escape works each time the
        ' control reappears.
        B_Voltar.Focus()

        If Ja_Carregado Then Exit Sub
        Ja_Carregado = True

        ' Passes the product's Ordem and its decimal places for fractional quantities; the column
        ' checks below read Controlador_Permissoes only after this call.
        _Controlador.Pesquisar(_Prod_Serv.Ordem, _Prod_Serv.Qtde_Fracionada_Casas_Decimais)
        ' Each quantity column is collapsed when its permission flag is false; nothing here shows
        ' them again, so hidden columns stay hidden for the life of the control.
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_ESTOQUE_ATUAL Then
            Coluna_Estoque_atual.Visibility = Windows.Visibility.Collapsed
        End If

        If Not _Controlador.Controlador_Permissoes.MOSTRAR_ENCOMENDAS Then
            Coluna_Encomendas.Visibility = Windows.Visibility.Collapsed
        End If

        If Not _Controlador.Controlador_Permissoes.MOSTRAR_PEDIDOS_COMPRA_PENDENTES Then
            Coluna_Pedidos_Compra.Visibility = Windows.Visibility.Collapsed
        End If

        If Not _Controlador.Controlador_Permissoes.MOSTRAR_PEDIDOS_VENDA_PENDENTES Then
            Coluna_Pedidos_Venda.Visibility = Windows.Visibility.Collapsed
        End If
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_RESERVADO Then
            Coluna_Reservas.Visibility = Windows.Visibility.Collapsed
        End If
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_ENTREGA_FUTURA Then
            Coluna_Entrega_Futura.Visibility = Windows.Visibility.Collapsed
        End If
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_EXPEDICAO Then
            Coluna_Expedição.Visibility = Windows.Visibility.Collapsed
        End If
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_EMPRESTIMOS_ENTRADA Then
            Coluna_Emprestimos_Entrada.Visibility = Windows.Visibility.Collapsed
        End If
        If Not _Controlador.Controlador_Permissoes.MOSTRAR_EMPRESTIMOS_SAIDA Then
            Coluna_Emprestimos_Saida.Visibility = Windows.Visibility.Collapsed
        End If


        ' Material shows colour and size, Publicacao shows edition, and every other type hides all
        ' three variant columns.
        If _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Material) Then
            Coluna_Cor.Visibility = Windows.Visibility.Visible
            Coluna_Tamanho.Visibility = Windows.Visibility.Visible
            Coluna_Edicao.Visibility = Windows.Visibility.Collapsed
        ElseIf _Prod_Serv.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Publicacao) Then
            Coluna_Cor.Visibility = Windows.Visibility.Collapsed
            Coluna_Tamanho.Visibility = Windows.Visibility.Collapsed
            Coluna_Edicao.Visibility = Windows.Visibility.Visible
        Else
            Coluna_Cor.Visibility = Windows.Visibility.Collapsed
            Coluna_Tamanho.Visibility = Windows.Visibility.Collapsed
            Coluna_Edicao.Visibility = Windows.Visibility.Collapsed
        End If

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Hides this control and hands Callback to the animation helper.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Callback)

    End Sub

#End Region

#Region " Colunas Botao "

    ''' <summary>
    ''' Loads the orders for the clicked row's branch, product, colour and size, with no edition
    ''' filter, then opens the detail screen with the "ENC" code.
    ''' </summary>
    Private Sub Coluna_Encomendas_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        ' The clicked grid row arrives in e.Item and must be a Retorno_Busca, or the CType fails.
        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        ' The query runs before the detail screen is built; that screen receives this control,
        ' whose Controlador property exposes the controller that holds the query's result.
        _Controlador.Pesquisar_Encomendas(Item.Ordem_Filial, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, "ENC", Me)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)


    End Sub

    ''' <summary>
    ''' Purchase orders: the Compras entry-operation code is used both as the movement filter and as
    ''' the code given to the detail screen.
    ''' </summary>
    Private Sub Coluna_Pedidos_Compra_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)


        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Compras)
        _Controlador.Pesquisar_Movimento(Item.Ordem_Filial, Operacao_Codigo, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao, False)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Sales orders: same flow as the purchase column, with the Vendas exit-operation code.
    ''' </summary>
    Private Sub Coluna_Pedidos_Venda_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Vendas)
        _Controlador.Pesquisar_Movimento(Item.Ordem_Filial, Operacao_Codigo, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao, False)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Reservations: same flow, with the Reserva exit-operation code.
    ''' </summary>
    Private Sub Coluna_Reservas_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)


        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Reserva)
        _Controlador.Pesquisar_Movimento(Item.Ordem_Filial, Operacao_Codigo, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao, False)
        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' A double click on a line opens the product information (UC_Informacoes_Produto: its purchases and open loans) of
    ''' the line's size, colour and edition.
    ''' </summary>
    Private Sub Grid_Estoque_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Grid_Estoque.MouseDoubleClick
        ' TryCast yields Nothing when no row is selected, and the handler then does nothing.
        Dim Item = TryCast(Grid_Estoque.SelectedItem, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)
        If Item Is Nothing Then Exit Sub
        Dim Tela As New UC_Informacoes_Produto(Item.Ordem_Prod_Serv, Item.Ordem_Tamanho, Item.Ordem_Cor, Item.Ordem_Edicao)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)
    End Sub

    ''' <summary>
    ''' Loans in: the query is Pesquisar_Consignacoes filtered by Tipos_Operacao.Compras, while the
    ''' detail screen gets the Consignado entry-operation code instead.
    ''' </summary>
    Private Sub Coluna_Emprestimos_Entrada_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Entrada.Consignado)
        _Controlador.Pesquisar_Consignacoes(Item.Ordem_Filial, Enumerador.Tipos_Operacao.Compras, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)

        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Loans out: mirror of loans in, querying with Tipos_Operacao.Vendas and opening the screen
    ''' with the Consignado exit-operation code.
    ''' </summary>
    Private Sub Coluna_Emprestimos_Saida_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Consignado)
        _Controlador.Pesquisar_Consignacoes(Item.Ordem_Filial, Enumerador.Tipos_Operacao.Vendas, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Future delivery: same movement flow as sales and reservations, with the Entrega_Futura
    ''' exit-operation code.
    ''' </summary>
    Private Sub Coluna_Entrega_Futura_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        Dim Operacao_Codigo As String = Ex_Enumeradores.Ler_Codigo(Enumerador.Operacao_Saida.Entrega_Futura)
        _Controlador.Pesquisar_Movimento(Item.Ordem_Filial, Operacao_Codigo, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao, False)
        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, Operacao_Codigo, Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Dispatch: uses the literal "EXP" code for both the query and the screen, and is the only
    ''' movement query here whose last argument is True.
    ''' </summary>
    Private Sub Coluna_Expedição_Botao_Click(ByVal Sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(e.Item, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        Dim Operacao_Codigo As String = "EXP"
        _Controlador.Pesquisar_Movimento(Item.Ordem_Filial, Operacao_Codigo, Item.Ordem_Prod_Serv, Item.Ordem_Cor, Item.Ordem_Tamanho, Item.Ordem_Edicao, True)

        Dim Tela As New UC_ProdServ_Detalhe_Estoque_Tipos(_Prod_Serv.Tipo, "EXP", Me)
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 300, 0, True)

    End Sub

    ''' <summary>
    ''' Also reached through F4. Opens a read-only search over View_Prod_Serv_Lotes limited to this
    ''' product and the selected row's branch.
    ''' </summary>
    Private Sub B_Lotes_Click() Handles B_Lotes.Click

        ' A branch row must be selected, because its Ordem_Filial filters the search; without one
        ' a medium dialog explains this and focus returns to B_Lotes.
        If Grid_Estoque.SelectedItem Is Nothing Then

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma filial para visualizar os lotes deste produto.",
                                     Tamanho:=Tamanhos_Dialogo_Modal.Medio, Foco:=B_Lotes)
            Exit Sub

        Else

            Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(Grid_Estoque.SelectedItem, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

            ' Each column is read-only and sortable, and binds, copies and sorts on the same view
            ' property, so clipboard copies and sort order follow the displayed value.
            Dim Col_Numero As New JaltaRioDataGridColuna_Texto
            With Col_Numero
                .IsReadOnly = True
                .Header = "Lote"
                .MinWidth = 100
                .Binding = New Binding("Lote")
                .ClipboardContentBinding = New Binding("Lote")
                .CanUserSort = True
                .SortMemberPath = "Lote"
            End With

            Dim Col_DataFabricacao As New JaltaRioDataGridColuna_DataHora
            With Col_DataFabricacao
                .IsReadOnly = True
                .Header = "Fabricação"
                .MinWidth = 80
                .Binding = New Binding("Data_Fabricacao")
                .ClipboardContentBinding = New Binding("Data_Fabricacao")
                .CanUserSort = True
                .SortMemberPath = "Data_Fabricacao"
            End With

            Dim Col_DataValidade As New JaltaRioDataGridColuna_DataHora
            With Col_DataValidade
                .IsReadOnly = True
                .Header = "Validade"
                .MinWidth = 80
                .Binding = New Binding("Data_Validade")
                .ClipboardContentBinding = New Binding("Data_Validade")
                .CanUserSort = True
                .SortMemberPath = "Data_Validade"
            End With

            Dim Col_Qtde As New JaltaRioDataGridColuna_Numerica
            With Col_Qtde
                .IsReadOnly = True
                .Header = "Qtde."
                .MinWidth = 80
                .Binding = New Binding("Quantidade")
                .ClipboardContentBinding = New Binding("Quantidade")
                .CanUserSort = True
                ' Uses the product's decimal places for the quantity column, so a product with,
                ' say, 3 places shows 1.5 as 1.500, as in the main grid's search.
                .Casas_Decimais = _Prod_Serv.Qtde_Fracionada_Casas_Decimais
                .SortMemberPath = "Quantidade"
            End With

            ' Det keeps only rows with this product's Ordem and the selected branch; VB's And
            ' evaluates both sides, which here are plain comparisons.
            Dim Busca As New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(
                                                Tela_Raiz:=Tela_Raiz,
                                                Tela_Em_Si:=Tela_Em_Si,
                                                Tela_Descricao:="Lotes - Busca",
                                                Controle_Foco:=B_Lotes,
                                                Det:=Function(L) (L.Ordem_Prod_Serv = _Prod_Serv.Ordem And L.Ordem_Filial = Item.Ordem_Filial),
                                                Campo_Texto:="Lote",
                                                Margem:=New Thickness(200, 70, 200, 70),
                                                Tela_Filtro:=New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca(),
                                                Borda_Fundo:=_Borda_Fundo_Modulo,
                                                Xpo_Permitir_Carga_Inicial:=True,
                                                Mostrar_Botao_Selecionar:=False,
                                                Permitir_Filtro_Inteligente:=True,
                                                Tamanho_Celula:=0,
                                                Permitir_Visoes:=False,
                                                Colunas:={Col_Numero, Col_DataFabricacao, Col_DataValidade, Col_Qtde},
                                                Classes_Nunca_Serializar:={GetType(Prod_Serv),
                                                                            GetType(Prod_Serv_Filial),
                                                                            GetType(Prod_Serv_Lote),
                                                                            GetType(Prod_Serv_Permissao_Filial),
                                                                            GetType(Prod_Serv_CEST)},
                                                Detalhar:=S9DbContext.Modelo_Base.Enterprise)

            ' The select button is also collapsed directly on the screen after it is built, since
            ' this search is for viewing only.
            Busca.B_Selecionar.Visibility = Windows.Visibility.Collapsed

        End If

    End Sub

    ''' <summary>
    ''' Also reached through F4. Opens a read-only search over View_Prod_Serv_Series for this
    ''' product and the selected row's branch, titled with the product name.
    ''' </summary>
    Private Sub B_Series_Click() Handles B_Series.Click

        ' Same selection rule as the lot search; without a branch row, a dialog is shown and focus
        ' returns to B_Series.
        If Grid_Estoque.SelectedItem Is Nothing Then

            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione ao menos uma filial para visualizar as séries deste produto.",
                                       Tamanho:=Tamanhos_Dialogo_Modal.Medio, Foco:=B_Series)
            Exit Sub
        End If

        Dim Item As Classe_ProdServ_Detalhe_Estoque.Retorno_Busca = CType(Grid_Estoque.SelectedItem, Classe_ProdServ_Detalhe_Estoque.Retorno_Busca)

        ' Two columns: a fixed 280-wide left-aligned serial column and a date column bound to
        ' Data_Alteracao, both sortable on their bound property.
        Dim Busca As New Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)(
                                            Tela_Raiz:=Tela_Raiz,
                                            Tela_Em_Si:=Tela_Em_Si,
                                            Tela_Descricao:="Séries - " & _Prod_Serv.Nome,
                                            Controle_Foco:=B_Series,
                                            Det:=Function(F) (F.Ordem_Prod_Serv = _Prod_Serv.Ordem And F.Ordem_Filial = Item.Ordem_Filial),
                                            Campo_Texto:="Serie",
                                            Margem:=New Thickness(200, 70, 200, 70),
                                            Borda_Fundo:=_Borda_Fundo_Modulo,
                                            Colunas:={New JaltaRioDataGridColuna_Texto() With {.IsReadOnly = True, .Header = "Série", .Binding = New Binding("Serie"), .ClipboardContentBinding = New Binding("Serie"),
                                                      .CanUserSort = True, .SortMemberPath = "Serie", .Width = New DataGridLength(280), .TextAlignment = TextAlignment.Left},
                                                      New JaltaRioDataGridColuna_DataHora With {.IsReadOnly = True, .Header = "Data Cadastro", .MinWidth = 80, .Binding = New Binding("Data_Alteracao"), .ClipboardContentBinding = New Binding("Data_Alteracao"),
                                                      .CanUserSort = True, .SortMemberPath = "Data_Alteracao"}},
                                            Classes_Nunca_Serializar:={GetType(Prod_Serv), GetType(Prod_Serv_Filial), GetType(Prod_Serv_Lote),
                                                                        GetType(Prod_Serv_Permissao_Filial), GetType(Prod_Serv_Serie), GetType(Prod_Serv_CEST)},
                                            Mostrar_Botao_Selecionar:=False,
                                            Detalhar:=S9DbContext.Modelo_Base.Enterprise)

        ' The select button is collapsed directly here as well, so the serial screen only lists
        ' records.
        Busca.B_Selecionar.Visibility = Windows.Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Atualiza o Template da Coluna "Filial" para destacar o Codigo/Nome conforme a ordenação atual do Grid.
    ''' </summary>
    Private Sub Grid_Estoque_Alterou_Ordenacao(ByVal sender As System.Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles Grid_Estoque.Alterou_Ordenacao
        ' Only template columns can swap their CellTemplate, so sorts on other column types are
        ' ignored.
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)
            'Destaca o Código/Nome em comunhão com a ordenação atual;
            If e.Coluna.Header = "Filial" Then
                ' Sorting the Filial column by Codigo_Filial highlights the code; any other sort
                ' path on that column highlights the name. The templates come from this control's
                ' resources via FindResource, which fails if the key is missing.
                If e.SortMemberPath = "Codigo_Filial" Then
                    Coluna.CellTemplate = Me.FindResource("Template_Filial_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = Me.FindResource("Template_Filial_Destaque_Nome")
                End If
            End If
        End If
    End Sub

#End Region

End Class
