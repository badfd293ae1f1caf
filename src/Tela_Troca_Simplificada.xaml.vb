' A WPF user control for a simplified exchange. It lives inside a parent movement screen and works
' entirely on that parent's movement controller, which holds the exchange line, its return
' controllers and the totals of the products given back. On its first load it finds the launch and
' find-sale panels inside Slider_Menu, builds a product header over a new return movement and
' places it in the launch panel, then turns off whatever the configuration or an already effected
' exchange forbids. The buttons act on the grid of exchanged products. Removal marks items
' excluded in the return controller that owns them, then recalculates the totals and raises change
' notifications. Price and quantity edits open overlay editors after a chain of guards, and
' confirming calls the controller before closing the hosting shell.
Imports System.Data.Common
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRio_Funcoes

Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes


''' <summary>
''' Besides the parent and the three panels, the control keeps no state of its own, and every
''' controller access goes through _Tela_Pai, so the constructor must have set it before any handler
''' runs.
''' </summary>
Public Class Tela_Troca_Simplificada : Inherits UserControl

#Region "Propriedades"

 

#Region " Controlador_Movimento "

    ''' <summary>
    ''' Read through the parent on every access rather than cached, so each handler uses whatever
    ''' controller the parent exposes at that moment.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento() As Classe_Movimento_Saida_Tela_Saida
        Get
            Return _Tela_Pai.Controlador_Movimento
        End Get
    End Property

#End Region

#Region " Tela_Pai "

    Public ReadOnly Property Tela_Pai() As ITela_Movimento
        Get
            Return _Tela_Pai
        End Get
    End Property
    Private _Tela_Pai As ITela_Movimento

#End Region

#Region " UCs "

    ''' <summary>
    ''' These three stay Nothing until the first Loaded event assigns them;
    ''' Desabilitar_Conteudo_Abas checks the two panels for Nothing for that reason.
    ''' </summary>
    Private _UC_Lancamento As UC_Movimento_Troca_Simplificada_Lancar
    Private _UC_Saidas As UC_Movimento_Troca_Simplificada_Encontrar
    Private _UC_Prod_Serv As UC_Movimento_Troca_Simplificada_Prod_Serv_Cabecalho

#End Region

#End Region

#Region "Construtores Integrados"

    ''' <summary>
    ''' InitializeComponent creates the XAML controls (Slider_Menu, the grid, the buttons) before
    ''' the parent is stored; nothing from the parent is read until Loaded.
    ''' </summary>
    Public Sub New(ByVal Tela_Pai As ITela_Movimento)
        InitializeComponent()
        _Tela_Pai = Tela_Pai
    End Sub

#End Region

#Region " Eventos Formulario"

    Private Sub Tela_Troca_Simplificada_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Loaded fires again whenever the control re-enters the visual tree. VB keeps a Static
        ' local of an instance method per instance, so the setup below runs once per control and
        ' the header is never created or added twice.
        Static _isLoaded As Boolean

        If _isLoaded Then Exit Sub
        _isLoaded = True

        Me.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))
        ' The panels are looked up by type inside Slider_Menu, and later code reaches their inner
        ' controls (Grid_Prod_Serv, B_Buscar_Vendas) only through these fields.
        _UC_Lancamento = Slider_Menu.Retorna_UserControl(Of UC_Movimento_Troca_Simplificada_Lancar)()
        _UC_Saidas = Slider_Menu.Retorna_UserControl(Of UC_Movimento_Troca_Simplificada_Encontrar)()
        ' The products given back are typed in the second tab through the exchange's item header, on a return movement of
        ' its own (on the sale's database) from which each item goes to the return of the document it was sold in.
        Dim Devolucao As New Classe_Entrada_Tela_Troca_Simplificada(Controlador_Movimento.Transacao.Conexao)
        Devolucao.Controlador_Itens.Nova_Linha()
        ' The header receives the return controller, a label text of "Produto", the parent's two
        ' grids (the same pair this control passes to its dialogs) and the exchange controller.
        _UC_Prod_Serv = New UC_Movimento_Troca_Simplificada_Prod_Serv_Cabecalho(Devolucao,
                                                                                 New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes With {.TEXTO_LABEL_PROD_SERV = "Produto"},
                                                                                 Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, Controlador_Movimento)
        ' Because the header sits inside Grid_Prod_Serv, disabling that grid in
        ' Desabilitar_Conteudo_Abas also blocks typing products.
        _UC_Lancamento.Grid_Prod_Serv.Children.Add(_UC_Prod_Serv)

        ' This must run after the panel fields are assigned above; any earlier call would find
        ' them Nothing and disable nothing.
        Desabilitar_Conteudo_Abas()
        Carrega_Dados_Cabecalho()
    End Sub

#End Region

#Region " Confirmar e fechar "

    ''' <summary>
    ''' The shell's confirm button: the returns of the items given back are confirmed with the sale (their value
    ''' counts in it and they are not offered again as pending ones) and the exchange closes.
    ''' </summary>
    Public Sub Confirma_Troca(sender As Object, e As System.Windows.RoutedEventArgs)
        ' If Confirmar_Troca throws, Fecha_Tela is never reached and the screen stays open.
        Controlador_Movimento.Confirmar_Troca()
        Fecha_Tela(sender, e)
    End Sub

    ''' <summary>The shell's back button: the screen that hosts the exchange closes.</summary>
    Public Sub Fecha_Tela(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim Tela As System.Windows.DependencyObject = Me
        ' Walk upward, using the logical parent and falling back to the visual parent when there
        ' is none, until a Tela_Shell_Layouts_Saida is found or the top of the tree is passed.
        Do While Tela IsNot Nothing AndAlso Not TypeOf Tela Is Tela_Shell_Layouts_Saida
            Tela = If(System.Windows.LogicalTreeHelper.GetParent(Tela), System.Windows.Media.VisualTreeHelper.GetParent(Tela))
        Loop
        ' When no shell is found, Tela ends as Nothing and the control hides itself instead.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(If(CType(Tela, System.Windows.UIElement), Me))
    End Sub

#End Region

#Region " Eventos Botões "

    Private Sub B_Apagar_Item_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Item.Click
        ' Only SelectedItem is used, so with several rows selected just that one row is removed.
        If DataGrid_Produtos_Trocados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Selecione ao menos um item para remover.", , , , , , , B_Apagar_Item)
            Exit Sub
        End If

        ' Once the exchange line is effected in stock or in finance its items are locked; the same
        ' test guards every editing button and Desabilitar_Conteudo_Abas.
        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse _
          Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta troca simplificada já foi efetivada, não será possível alterar.", , , , , , , B_Apagar_Item)
            Exit Sub
        End If

        Dim Item As Movimento_Item = DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item)

        ' The grid shows items from all return controllers together, so the owning controller is
        ' found as the one whose list of non-excluded items contains this item.
        Dim Controlador_Entrada As Classe_Entrada_Tela_Troca_Simplificada = _
            (From F In Controlador_Movimento.Controladores_Entrada _
             Where F.Controlador_Itens.Lista_Sem_Excluidos.Contains(Item) _
             ).FirstOrDefault()

        ' The item is excluded through its own controller, which is why the lookup above searches
        ' only lists without excluded items.
        Controlador_Entrada.Controlador_Itens.Marca_Linha_Excluida(Item)

        ' Totals are recalculated before the notifications so that bindings reading these four
        ' property names get the new values.
        Controlador_Movimento.Calcular_Valor_Produtos_Trocados()
        Controlador_Movimento.Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
        Controlador_Movimento.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
        Controlador_Movimento.Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")
        Controlador_Movimento.Envia_Propriedade_Alterada("Maximo_Casas_Decimais_Produtos_Trocados")
    End Sub

    Private Sub B_Apagar_Todos_Itens_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Apagar_Todos_Itens.Click

        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse _
            Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta troca simplificada já foi efetivada, não será possível alterar.", , , , , , , B_Apagar_Todos_Itens)
            Exit Sub
        End If

        ' "Não" is passed as the dialog's default answer.
        Dim D As New Dialogo(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si,
                                          "Atenção",
                                          "Deseja realmente remover todos os itens lançados?",
                                          New String() {"Sim", "Não"},
                                          New String() {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                          , "Não",,, B_Apagar_Todos_Itens)

        AddHandler D.Dialogo_Concluido, Sub(ByVal Dialogo As S9_Funcoes.Dialogo,
                                            ByVal args As Dialogo_Concluido_EventArgs
                                            )

                                            ' Only the answer "Não" stops here; any other value of
                                            ' Botao_Selecionado goes on to remove everything.
                                            If Dialogo.Botao_Selecionado = "Não" Then
                                                Exit Sub
                                            End If

                                            ' The grid's items are copied first so the loop does
                                            ' not enumerate the bound collection while items are
                                            ' being marked excluded.
                                            Dim Lista_Temp As New List(Of Movimento_Item)(From X As Movimento_Item In DataGrid_Produtos_Trocados.Items)

                                            For Each Item As Movimento_Item In Lista_Temp
                                                Dim Controlador_Entrada As Classe_Entrada_Tela_Troca_Simplificada = _
                                                    (From F In Controlador_Movimento.Controladores_Entrada _
                                                     Where F.Controlador_Itens.Lista_Sem_Excluidos.Contains(Item) _
                                                     ).FirstOrDefault()

                                                Controlador_Entrada.Controlador_Itens.Marca_Linha_Excluida(Item)
                                            Next

                                            Controlador_Movimento.Calcular_Valor_Produtos_Trocados()
                                            Controlador_Movimento.Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
                                            Controlador_Movimento.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
                                            Controlador_Movimento.Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")
                                            Controlador_Movimento.Envia_Propriedade_Alterada("Maximo_Casas_Decimais_Produtos_Trocados")

                                            ' After the removal, focus moves from Grid_Host to the
                                            ' next focusable element.
                                            Grid_Host.MoveFocus(New System.Windows.Input.TraversalRequest(FocusNavigationDirection.Next))

                                        End Sub
    End Sub

    Private Sub B_Detalhe_Item_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Detalhe_Item.Click
        ' The count is checked here, but only SelectedItem is read below.
        If DataGrid_Produtos_Trocados.SelectedItems.Count <= 0 Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Editar", "Selecione um item para visualizar o detalhe.")
            Exit Sub
        End If

        ' The product type code is mapped to the enumeration; only lot and serial products have a
        ' detail view, and any other type does nothing and shows no message.
        Select Case Ex_Enumeradores.Ler_Item(Of Enumerador.Tipos_Prod_Serv, String)(DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item).Linha_Banco_Dados.Tipo)
            Case Enumerador.Tipos_Prod_Serv.Produto_Lote
                _UC_Prod_Serv.Mostrar_Lotes(DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item), True)
            Case Enumerador.Tipos_Prod_Serv.Produto_Serie
                _UC_Prod_Serv.Mostrar_Series(DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item), True)
        End Select
    End Sub

    Private Sub B_Editar_Preco_Unitario_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Editar_Preco_Unitario.Click

        If DataGrid_Produtos_Trocados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Selecione um produto para editar o preço unitário.", , , , , , , B_Editar_Preco_Unitario)
            Exit Sub
        End If

        ' The guards run in order (a selection, a single selection, the configuration, the
        ' effected state), and only the first one that fails shows its message.
        If DataGrid_Produtos_Trocados.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Selecione apenas um item para editar o preço unitário.", , , , , , , B_Editar_Preco_Unitario)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Configuracoes_Movimento.PERMITE_ALTERAR_PRECO_LANCADO_TROCA_SIMPLIFICADA = False Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta tela esta configurada para não permitir alterar o preço de itens lançados.", , , , , , , B_Editar_Preco_Unitario)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse _
            Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta troca simplificada já foi efetivada, não será possível alterar.", , , , , , , B_Editar_Preco_Unitario)
            Exit Sub
        End If

        ' Here the row is cast to Movimento_Item_Entrada, whereas removal uses the base
        ' Movimento_Item.
        Dim Linha As Movimento_Item_Entrada = DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item_Entrada)
        Dim UC As New UC_Movimento_Troca_Simplificada_Alterar_Preco( _
           Me,
           Linha, B_Editar_Preco_Unitario)

        ' The editor opens as an overlay in the parent's grids and this handler returns at once,
        ' so any change is applied by the editor itself.
        Modulo_Animacoes.Exibir_Tela(UC, Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si)
    End Sub

    Private Sub B_Editar_Quantidade_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Editar_Quantidade.Click
        If DataGrid_Produtos_Trocados.SelectedItem Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Selecione um produto para editar a quantidade.", , , , , , , B_Editar_Quantidade)
            Exit Sub
        End If

        If DataGrid_Produtos_Trocados.SelectedItems.Count > 1 Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Selecione apenas um item para editar a quantidade.", , , , , , , B_Editar_Quantidade)
            Exit Sub
        End If

        If Me.Controlador_Movimento.Configuracoes_Movimento.PERMITE_ALTERAR_QTD_LANCADO_TROCA_SIMPLIFICADA = False Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta tela esta configurada para não permitir alterar a quantidade de itens lançados.", , , , , , , B_Editar_Quantidade)
            Exit Sub
        End If

        If Controlador_Movimento.Linha.Efetivado_Estoque OrElse _
            Controlador_Movimento.Linha.Efetivado_Financeiro Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "Esta troca simplificada já foi efetivada, não será possível alterar.", , , , , , , B_Editar_Quantidade)
            Exit Sub
        End If

        Dim Linha As Movimento_Item_Entrada = DirectCast(DataGrid_Produtos_Trocados.SelectedItem, Movimento_Item_Entrada)

        ' The type is compared by its stored code. For serial products the quantity cannot be
        ' edited here.
        If Linha.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Produto_Serie) Then
            Dialogo.Exibir(Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si, "Atenção", "A quantidade de produtos com série não poder ser alterada.", , , , , , , B_Editar_Quantidade)
            Exit Sub
        End If

        Dim UC As New UC_Movimento_Troca_Simplificada_Alterar_Quantidade( _
            Me,
            Linha, B_Editar_Quantidade)

        Modulo_Animacoes.Exibir_Tela(UC, Tela_Pai.Grid_Raiz, Tela_Pai.Grid_Em_Si)
    End Sub

#End Region

#Region " Métodos 'Desabilitar'"

    Public Sub Desabilitar_Conteudo_Abas()
        If _UC_Saidas IsNot Nothing Then
            ' The find-sale button is switched off when Corporate is off or the configuration
            ' forbids finding a sale; nothing here switches it back on.
            If S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate = False OrElse Controlador_Movimento.Configuracoes_Movimento.PERMITE_ENCONTRAR_VENDA_TROCA_SIMPLIFICADA = False Then
                _UC_Saidas.B_Buscar_Vendas.IsEnabled = False
            End If
        End If

        ' The launch grid is disabled when Corporate is off, when typing is not allowed, or when
        ' the line is effected. For example, with Corporate on and typing allowed,
        ' Efetivado_Estoque = True alone is enough to disable it.
        If _UC_Lancamento IsNot Nothing AndAlso _
           ((Ambiente.Seguranca.Habilita_Corporate = False OrElse Controlador_Movimento.Configuracoes_Movimento.PERMITE_DIGITAR_PRODUTOS_PRECOS_TROCA_SIMPLIFICADA = False) OrElse _
           (Controlador_Movimento.Linha.Efetivado_Estoque = True OrElse _
           Controlador_Movimento.Linha.Efetivado_Financeiro = True)) Then
            _UC_Lancamento.Grid_Prod_Serv.IsEnabled = False
        End If
    End Sub

#End Region


#Region " Métodos 'Carregar' "

    Private Async Sub Carrega_Dados_Cabecalho()
        With Controlador_Movimento
            With .Linha
            End With
        End With
    End Sub

#End Region

End Class
