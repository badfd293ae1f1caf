' A WPF filter screen for a received-receivables report that binds to a report controller built
' from the report kind passed to the constructor. Lookup fields (branch, bank account, plan levels
' 2 and 3, client class) hand the search to detail objects on the controller through Selecionar.
' The vendor, second-vendor and client lookups first animate the panel to the search screen's
' minimum size, then open the search. Each search's completion handler shrinks the panel back,
' writes the chosen entity into the controller and advances focus. The Foco field remembers which
' control opened a lookup, so Move_Foco_Proximo can step past it exactly once. Changing the report
' type recomputes whether Filial is required.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
''' <summary>
''' Docked report screen whose controls bind to _Controlador through DataContext; the event handlers
''' below only open searches, adjust focus and layout, and copy selections into the controller.
''' </summary>
Public Class Tela_Rel_Contas_A_Receber_Recebidas : Inherits JaltaRioTela_Acoplavel

#Region "Declarações Gerais"

    ''' <summary>
    ''' Created in the constructor and kept for the screen's lifetime; it is the DataContext and
    ''' owns the Detalhe_* lookup objects that the handlers fill in.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Contas_Receber_Recebidas_Relatorios
    ''' <summary>
    ''' Passed as the duration argument to every resize animation and to Exibir, so changing it
    ''' changes all panel and fade timings together.
    ''' </summary>
    Private Tempo As Decimal = 100D

    ''' <summary>
    ''' The search screens are recreated on every lookup click; because the fields are WithEvents,
    ''' assigning a new instance moves the Handles-bound Terminou_Pesquisa handler to that instance
    ''' automatically.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Kept separate from _Pesquisa_Funcionarios so each Terminou_Pesquisa handler writes only to
    ''' its own vendor detail.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios2 As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Busca_Cidades As Tela_Busca_Basicos(Of Cidades, Cidades)

    ''' <summary>
    ''' Assigning through this property sets the WithEvents field, which is what attaches
    ''' _Busca_Cidades_Selecionou_Entidade to each newly created city search.
    ''' </summary>
    Public Property Busca_Cidades() As Tela_Busca_Basicos(Of Cidades, Cidades)
        Get
            Return _Busca_Cidades
        End Get
        Set(ByVal Value As Tela_Busca_Basicos(Of Cidades, Cidades))
            _Busca_Cidades = Value
        End Set
    End Property
    ''' <summary>
    ''' Control that opened the current lookup; Move_Foco_Proximo moves focus onward from it and
    ''' then clears it.
    ''' </summary>
    Private Foco As Control

    Private _Tela_Espera As Espera_Circular

#End Region

    ''' <summary>
    ''' Builds the controller before InitializeComponent, then sets it as DataContext so the XAML
    ''' bindings resolve against it.
    ''' </summary>
    Public Sub New(ByVal Tipo As Tipo_Relatorios_Contas)

        _Controlador = New Classe_Contas_Receber_Recebidas_Relatorios(Tipo)
        InitializeComponent()
        ' Insira código de inicialização abaixo desta linha
        Me.DataContext = _Controlador

        ' Move_Foco has no Handles clause here, so this AddHandler is the only subscription that
        ' lets the controller ask the screen to advance focus.
        AddHandler _Controlador.Move_Foco, AddressOf Move_Foco_Proximo

    End Sub

#Region "Filial"
    ''' <summary>
    ''' Clears error messages first so a requirement that no longer applies leaves no stale message.
    ''' Example: with Habilita_Corporate on, Faturamento with Relatorio_de_OS gives False from the
    ''' first block, skips the second and matches neither later block, so Filial stays optional;
    ''' with Habilita_Corporate off, the second block makes it required.
    ''' </summary>
    Private Sub Cbo_Tipo_Relatorio_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Cbo_Tipo_Relatorio.SelectionChanged
        Funcoes.Limpa_Mensagens_Erro(Me)

        If ((Not Ambiente.Seguranca.Habilita_Corporate) AndAlso _Controlador.Tipo_Relatorio = Tipo_Relatorios_Contas.Detalhado AndAlso (
          _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Relatorio_de_Cupons_Vendidos OrElse _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Todos)) OrElse ((Not Ambiente.Seguranca.Habilita_Corporate) AndAlso
          _Controlador.Tipo_Relatorio = Tipo_Relatorios_Contas.Faturamento AndAlso _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Relatorio_por_Pedido) Then
            Filial.Requerido = True
        Else
            Filial.Requerido = False
        End If

        ' This block can only switch the requirement on, never off, adding OS and coupon reports
        ' under Faturamento when Habilita_Corporate is off.
        If (Not Ambiente.Seguranca.Habilita_Corporate) AndAlso _Controlador.Tipo_Relatorio = Tipo_Relatorios_Contas.Faturamento Then
            If _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Relatorio_por_Pedido OrElse _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Relatorio_de_OS OrElse _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Relatorio_de_Cupons_Vendidos Then
                Filial.Requerido = True
            End If
        End If

        ' These two blocks ignore Habilita_Corporate, so the analytic, synthetic and NFE_NCM
        ' Faturamento reports, and the analytic Detalhado report, always require a branch.
        If _Controlador.Tipo_Relatorio = Tipo_Relatorios_Contas.Faturamento Then
            If _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico OrElse _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Sintetico OrElse _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.NFE_NCM Then
                Filial.Requerido = True
                Exit Sub
            End If
        End If

        If _Controlador.Tipo_Relatorio = Tipo_Relatorios_Contas.Detalhado Then
            If _Controlador.Tipo = Tipo_Relatorios_Contas_A_Pagar.Analitico Then
                Filial.Requerido = True
                Exit Sub
            End If
        End If

    End Sub
#End Region

#Region "Pesquisas no Grid Manutenção"
    ''' <summary>
    ''' Marking the tunnelling double-click as handled stops it and the bubbling MouseDoubleClick
    ''' from reaching the control buttons and their children.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub
#End Region

#Region "Filiais"
    ''' <summary>
    ''' Records Filial in Foco before the search opens, so a later focus request moves on from this
    ''' field.
    ''' </summary>
    Private Sub Filial_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Filial.Clicou_Lupa
        Foco = Filial

        ' The lookup runs on the controller's Detail object, which receives the field and its
        ' current text; the field is passed a second time further down the argument list.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Filial, Nothing, Filial.Text,
                                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Filial, False, False,
                                          Estilo_Borda_Fundo_Modulos.Corporate, Nothing, 0, False, True, True, "")
    End Sub
#End Region

#Region "Plano 1,2 e 3"
    ''' <summary>
    ''' Same pattern as Filial, driven by the controller's bank-account detail object.
    ''' </summary>
    Private Sub Conta_Bancaria_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Conta_Bancaria.Clicou_Lupa
        Foco = Conta_Bancaria

        _Controlador.Detalhe_Contas_Bancarias.Selecionar(Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca", Conta_Bancaria, Nothing, Conta_Bancaria.Text,
                                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Conta_Bancaria, False, False,
                                          Estilo_Borda_Fundo_Modulos.Corporate, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Plan level 2 lookup; Foco is set before the search opens, as in the other lupa handlers.
    ''' </summary>
    Private Sub Plano2_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano2.Clicou_Lupa
        Foco = Plano2

        _Controlador.Detalhe_Plano_2.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas 2 - Busca", Plano2, Nothing, Plano2.Text,
                                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Plano2, False, False,
                                          Estilo_Borda_Fundo_Modulos.Corporate, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Plan level 3 lookup, identical in shape to Plano2 but bound to Detalhe_Plano_3.
    ''' </summary>
    Private Sub Plano3_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano3.Clicou_Lupa
        Foco = Plano3

        _Controlador.Detalhe_Plano_3.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas 3 - Busca", Plano3, Nothing, Plano3.Text,
                                          Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Plano3, False, False,
                                          Estilo_Borda_Fundo_Modulos.Corporate, Nothing, 0, False, True, True, "")
    End Sub
#End Region

#Region "Cliente"
    ''' <summary>
    ''' Client-class lookup through Detalhe_Classe_Cliente, using the same argument layout as the
    ''' other lupa handlers.
    ''' </summary>
    Private Sub Classe_Cliente_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Classe_Cliente.Clicou_Lupa
        Foco = Classe_Cliente

        _Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes de Clientes - Busca", Classe_Cliente, Nothing, Classe_Cliente.Text,
                                   Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Classe_Cliente, False, False,
                                   Estilo_Borda_Fundo_Modulos.Corporate, Nothing, 0, False, True, True, "")
    End Sub

    ''' <summary>
    ''' Runs only when Habilita_Corporate is on, so otherwise Foco is not set here. The key is not
    ''' marked handled, so Down still reaches the normal processing.
    ''' </summary>
    Private Sub Cidade_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Cidade.PreviewKeyDown
        If Not Ambiente.Seguranca.Habilita_Corporate Then Exit Sub
        Foco = Cidade

        ' Opens only on Down and only if the current branch enables Busca_Cidade_SetaBaixo. The
        ' filter keeps rows with a non-empty Cidade; the search starts from the field's text.
        If e.Key = Key.Down AndAlso Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then _
        Busca_Cidades = New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Raiz, Tela_Em_Si, "Cidades - Busca", Cbo_Tipo_Rel, Nothing,
                                                                        Cidade.Text, Nothing, Function(F) F.Cidade <> "", New String() {"Cidade", "UF", "Ordem"}, "Cidade", New String() {"Cidade", "Estado"}, Nothing,
                                                                        Nothing, Cidade, False, False, Nothing, Nothing, Estilo_Borda_Fundo_Modulos.Corporate, 0, False, True, True, "",
                                                                        Nothing, S9DbContext.Modelo_Base.Basicos, Nothing)
    End Sub
    ''' <summary>
    ''' Takes only the first selected city; First throws on an empty list, so the search must raise
    ''' this event with at least one entry. Focus then moves past Cidade through Foco.
    ''' </summary>
    Private Sub _Busca_Cidades_Selecionou_Entidade(ByVal Entidades_Selecionada As List(Of Cidades)) Handles _Busca_Cidades.Selecionou_Entidade
        _Controlador.Cidade = Entidades_Selecionada.First.Cidade
        Me.Move_Foco_Proximo()
    End Sub

#End Region

#Region "Vendedor"
    ''' <summary>
    ''' Builds a fresh employee search on each click, filtered to vendors only with three records
    ''' per page; its MinHeight and MinWidth (500 and 900) become the targets of the panel
    ''' animations below.
    ''' </summary>
    Private Sub Vendedor_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Vendedor.Clicou_Lupa
        Foco = Vendedor
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                                       New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                           "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_Funcionarios_Busca_Filtro,
                                                                                                                          Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Credev,
                                                                                                                          New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        ' The right side is a comparison, so photo search is switched on only when the user
        ' changes to the full-search template and off for every other template.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        ' Sets Vendedor alone and clears the technician and combined flags, so the list shows
        ' vendors only.
        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        _Pesquisa_Funcionarios.MinHeight = 500
        _Pesquisa_Funcionarios.MinWidth = 900

        ' Window and panel are captured before the animations start, so both completion callbacks
        ' act on the same objects.
        Dim Janela As Window = Janela_Responsavel
        Dim Painel As FrameworkElement = Me

        ' The height animates first. Its completion sets the final height and, in a
        ' JaltaRioJanela_Host, the window width. The width animation's completion opens the
        ' search at opacity 0, so Exibir can fade it in.
        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, _Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0,
                                       Sub()
                                           Painel.Height = _Pesquisa_Funcionarios.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Funcionarios.MinWidth
                                           End If
                                       End Sub, False)

        ' Data_De is passed where the client search passes its own field, and Vendedor as the
        ' field to fill; Width is set after the animation so the final size stays fixed.
        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, _Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0,
                                        Sub()
                                            _Pesquisa_Funcionarios.Opacity = 0
                                            _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Vendedor.Text, New Thickness(10, 50, 10, 10), Vendedor, False, True, True, True, True)
                                            _Pesquisa_Funcionarios.Exibir(Tempo, 0, Nothing, True)
                                            Painel.Width = _Pesquisa_Funcionarios.MinWidth

                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Funcionarios.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' The shrink back to Tela_Raiz's minimum size starts before the early exits, so a cancelled or
    ''' empty search still restores the layout.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa
        Dim Painel As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                                       Sub() Painel.Height = Tela_Raiz.MinHeight, True)

        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                                        Sub() Painel.Width = Tela_Raiz.MinWidth, True)

        ' Cancelled searches and searches with no selection leave the vendor detail and the focus
        ' unchanged.
        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' Desabilita_Buscas is set True around the three writes and cleared after them. The order
        ' is Ordem to Valor_Salvar, Codigo to Valor_Chave, then Apelido to Valor_Detalhe.
        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
        _Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido

        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = False

        ' Foco still holds Vendedor from the lupa click, so focus advances past that field.
        Move_Foco_Proximo()
    End Sub
#End Region

#Region "Vendedor2"
    ''' <summary>
    ''' Mirror of Vendedor_Clicou_Lupa that uses its own search field, so its completion writes to
    ''' Detalhe_Vendedor2 and never to the first vendor.
    ''' </summary>
    Private Sub Vendedor2_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Vendedor2.Clicou_Lupa
        Foco = Vendedor2
        _Pesquisa_Funcionarios2 = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                                       New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                           "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New Tela_Funcionarios_Busca_Filtro,
                                                                                                                          Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Credev,
                                                                                                                          New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Funcionarios2.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Funcionarios2.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"

        With _Pesquisa_Funcionarios2.Controlador.Controlador_Filtro
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        _Pesquisa_Funcionarios2.MinHeight = 500
        _Pesquisa_Funcionarios2.MinWidth = 900

        Dim Janela As Window = Janela_Responsavel
        Dim Painel As FrameworkElement = Me

        ' Height animation first; its completion sets the final height and, in a
        ' JaltaRioJanela_Host, the window width.
        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, _Pesquisa_Funcionarios2.MinHeight, Nothing, Tempo, 0,
                                       Sub()
                                           Painel.Height = _Pesquisa_Funcionarios2.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Funcionarios2.MinWidth
                                           End If
                                       End Sub, False)

        ' Width animation; its completion opens the search at opacity 0, calls Exibir and pins the
        ' final width and host height.
        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, _Pesquisa_Funcionarios2.MinWidth, Nothing, Tempo, 0,
                                        Sub()
                                            _Pesquisa_Funcionarios2.Opacity = 0
                                            _Pesquisa_Funcionarios2.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_De, Vendedor2.Text, New Thickness(10, 50, 10, 10), Vendedor2, False, True, True, True, True)
                                            _Pesquisa_Funcionarios2.Exibir(Tempo, 0, Nothing, True)

                                            Painel.Width = _Pesquisa_Funcionarios2.MinWidth

                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Funcionarios2.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' Restores the panel size even on cancel, then copies the selected employee into
    ''' Detalhe_Vendedor2 inside the same Desabilita_Buscas bracket as the first vendor.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios2_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios2.Terminou_Pesquisa
        Dim Painel As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0,
                                       Sub() Painel.Height = Tela_Raiz.MinHeight, True)

        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0,
                                        Sub() Painel.Width = Tela_Raiz.MinWidth, True)

        If Cancelado Then Exit Sub
        If Entidade_Selecionada Is Nothing Then Exit Sub

        _Controlador.Detalhe_Vendedor2.Desabilita_Buscas = True
        _Controlador.Detalhe_Vendedor2.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Detalhe_Vendedor2.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Vendedor2.Valor_Detalhe = Entidade_Selecionada.Apelido

        _Controlador.Detalhe_Vendedor2.Desabilita_Buscas = False

        Move_Foco_Proximo()
    End Sub

#End Region

#Region "Cliente Fornecedor"
    ''' <summary>
    ''' Client search: Limpar_Propriedades resets the filter first, so only the flags set below
    ''' apply. The result is active clients of client type only, with three records per page.
    ''' </summary>
    Private Sub Fornecedor_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente.Clicou_Lupa
        Foco = Cliente
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                       New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                                           "Estilo_Expander_Busca_Financeiro", "Estilo_Borda_Externa_Financeiro", "Nome", New CustomerSupplierSearchFilterView,
                                                                                                                          Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Versao_Shop.Credev,
                                                                                                                          New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
        ' Alterou_Template only covers later template changes, so photo search is also set here
        ' from the starting layout.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With

        _Pesquisa_Cliente.MinHeight = 500
        _Pesquisa_Cliente.MinWidth = 900

        Dim Janela As Window = Janela_Responsavel
        Dim Painel As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, Tempo, 0,
                                       Sub()
                                           Painel.Height = _Pesquisa_Cliente.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Cliente.MinWidth
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, Tempo, 0,
                                        Sub()
                                            _Pesquisa_Cliente.Opacity = 0
                                            ' Unlike the vendor searches, Cliente is passed both
                                            ' as the anchor argument and as the field to fill.
                                            _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Cliente, Cliente.Text, New Thickness(10, 50, 10, 10), Cliente, False, True, True, True, True)
                                            _Pesquisa_Cliente.Exibir(Tempo, 0, Nothing, True)

                                            Painel.Width = _Pesquisa_Cliente.MinWidth

                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Cliente.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

    ''' <summary>
    ''' Shrinks back to this screen's own MinHeight and MinWidth, not Tela_Raiz's, and does so
    ''' before the cancel check.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean,
                                                   ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim Painel As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Painel, Painel.ActualHeight, Me.MinHeight, Nothing, Tempo, 0,
                                       Sub() Painel.Height = Me.MinHeight, True)

        Modulo_Animacoes.Animar_Largura(Painel, Painel.ActualWidth, Me.MinWidth, Nothing, Tempo, 0,
                                        Sub() Painel.Width = Me.MinWidth, True)

        ' Or evaluates both sides; either a cancel or a missing entity skips the writes.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Writes key, detail text and saved value in that order, with no Desabilita_Buscas
        ' bracket, and takes the detail text from Nome rather than Apelido.
        _Controlador.Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
        _Controlador.Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem

        Move_Foco_Proximo()

    End Sub
#End Region

#Region "Tela Detalhe"
    ''' <summary>
    ''' Loaded can fire again when the screen is re-attached to the visual tree; the Static flag,
    ''' which is per instance, makes Inicializar run only once.
    ''' </summary>
    Private Sub Tela_Contas_A_Pagar_Relatorios_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Static _telaCarregada As Boolean

        If _telaCarregada Then Exit Sub
        _telaCarregada = True

        _Controlador.Inicializar()
        Cbo_Tipo_Relatorio.Focus()

    End Sub

    Private Sub btnImprimir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' The event is marked handled up front and released only in Case Else. A P key press therefore
    ''' stays handled whether or not Ctrl is down, while Escape closes the screen through
    ''' Botoes_Controle_Tela.
    ''' </summary>
    Private Sub Tela_Contas_Pagar_Fornecedor_Relatorio_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        e.Handled = True
        ' Bitmask test, so Ctrl counts as pressed even when Shift or Alt are also held.
        Dim Tecla_Control_Press As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case Key.P
                ' Printing from the keyboard follows the button's IsEnabled state, so the shortcut
                ' cannot print when the button is disabled.
                If Tecla_Control_Press AndAlso btnImprimir.IsEnabled = True Then Imprimir()
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region "Movimentar Foco"
    ''' <summary>
    ''' Public because the controller's Move_Foco event and each selection handler call it. With no
    ''' pending Foco it does nothing; otherwise it moves to the next control in tab order and clears
    ''' Foco, so a second call has no effect.
    ''' </summary>
    Public Sub Move_Foco_Proximo()
        If Foco Is Nothing Then Exit Sub
        Foco.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        Foco = Nothing
    End Sub
#End Region

#Region "Botao Ajuda"
    ''' <summary>
    ''' The Static popup is per instance and is replaced only when absent or closed, so repeated
    ''' clicks while it is open do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Datas_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Datas.Click
        Static AjudaDatasPopup As UC_Ajuda_Rel_Contas_Datas

        If AjudaDatasPopup Is Nothing OrElse AjudaDatasPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then

            AjudaDatasPopup = New UC_Ajuda_Rel_Contas_Datas()
            AjudaDatasPopup.Mostrar(Me, B_Ajuda_Datas, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Same single-instance rule as the dates help, for the renegotiated-only option.
    ''' </summary>
    Private Sub B_Ajuda_Somente_Renegociados_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Somente_Renegociados.Click
        Static AjudaRenegociadosPopup As UC_Ajuda_Rel_Contas_Renegociados

        If AjudaRenegociadosPopup Is Nothing OrElse AjudaRenegociadosPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then

            AjudaRenegociadosPopup = New UC_Ajuda_Rel_Contas_Renegociados()
            AjudaRenegociadosPopup.Mostrar(Me, B_Ajuda_Somente_Renegociados, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Same single-instance rule, for the branch help anchored to B_Ajuda_Filial.
    ''' </summary>
    Private Sub B_Ajuda_Filial_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Ajuda_Filial.Click
        Static AjudaFilialPopup As UC_Ajuda_Rel_Contas_Filial

        If AjudaFilialPopup Is Nothing OrElse AjudaFilialPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then

            AjudaFilialPopup = New UC_Ajuda_Rel_Contas_Filial()
            AjudaFilialPopup.Mostrar(Me, B_Ajuda_Filial, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' When the end date changes, any error on Data_De is cleared along with its warning text;
    ''' nothing is cleared when the error text is already empty.
    ''' </summary>
    Private Sub Data_Ate_Data_Selecionada_Changed(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Data_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Data_De.Mensagem_Erro) Then
            Data_De.Mensagem_Erro = ""
            Data_De.Mensagem_Atencao = ""
        End If
    End Sub

#End Region

#Region "Ajuda Cartao de Credito"
    ''' <summary>
    ''' Uses MouseUp instead of Click, but follows the same single-instance popup rule as the other
    ''' help buttons.
    ''' </summary>
    Private Sub B_Ajuda_Cartao_Credito_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Cartao_Credito.MouseUp
        Static AjudaCartaoCreditoPopup As Ajuda_Recebiveis_Cartao_Credito

        If AjudaCartaoCreditoPopup Is Nothing OrElse AjudaCartaoCreditoPopup.Situacao = JaltaRioPopup_Situacao.Fechada Then

            AjudaCartaoCreditoPopup = New Ajuda_Recebiveis_Cartao_Credito
            AjudaCartaoCreditoPopup.Mostrar(Me, B_Ajuda_Cartao_Credito, Nothing)

        End If
    End Sub
#End Region

End Class
