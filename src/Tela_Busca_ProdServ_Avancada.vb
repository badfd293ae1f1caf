' Drives an advanced product-and-service search screen in two variants (TipoConsulta1 and
' TipoConsulta2) on top of the generic Tela_Busca_Simples. The constructor picks the templates,
' filter control, buttons control and configuration name from the variant, then sets up the
' controller, permissions and focus handling. The template the user picks decides whether results
' show in the inherited ListBox or in a JaltaRioDataGrid that is loaded from a resource dictionary
' on the first Loaded event. The photo popup, background photo loading, page size, horizontal
' scrolling and selection all follow that choice. Keyboard shortcuts, the similar-products screen
' and sort-driven cell template swaps also hang off this screen.
Imports S9_Classes
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports System.ComponentModel.DataAnnotations

Imports JaltaRio_Classe_Dados
Imports System.Threading
Imports System.Data.Entity
Imports System.Collections.Generic
Imports S9_Funcoes
Imports S9_Ambiente.Recursos.Temas
Imports JaltaRio_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Busca_ProdServ_Avancada
    Inherits Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Linha_Pesquisa_Avancada_Prod_Serv, Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ)

#Region "Variáveis"

    ''' <summary>
    ''' Nested similar-products screen, created on each Produtos_Similares_Click; WithEvents lets
    ''' its Terminou_Pesquisa be handled here.
    ''' </summary>
    Private WithEvents _Pesquisa_Prod_Serv_Similares As Tela_Busca_ProdServ_Avancada
    ''' <summary>
    ''' Null until the first Loaded event finds a grid in the resource dictionary, so every use
    ''' checks for Nothing first.
    ''' </summary>
    Private WithEvents _DataGrid_Busca As JaltaRioDataGrid

    ''' <summary>
    ''' Set on each template change and cleared once the ListBox containers are generated and the
    ''' first item is focused.
    ''' </summary>
    Private _Focar_Lista As Boolean

    ''' <summary>
    ''' True only while the ProdServ_Consulta_2_Simples3 template is active and the user has not
    ''' clicked the popup's close button.
    ''' </summary>
    Private _Exibir_PopUp_Foto As Boolean
    Private _PopUp_Foto As UC_ProdServ_Busca_Avancada_Foto

    ''' <summary>
    ''' The style names are kept so the similar-products screen can be built with the same look as
    ''' this one.
    ''' </summary>
    Private _Nome_Estilo_Borda_Externa As String
    Private _Nome_Estilo_Expander As String

    ''' <summary>
    ''' Only the property matching the variant is set in the constructor; the other stays False.
    ''' </summary>
    Public Property Permite_Abrir_Configuracao_Consulta_1 As Boolean
    Public Property Permite_Abrir_Configuracao_Consulta_2 As Boolean
    Public Property Permite_Visualizar_Qtde_Estoque As Boolean = True
    Public Property Tipo_Consulta As Tipo_Busca_Avancada_Prod_Serv
    Public Property Buscar_Ao_Carregar_Tela As Boolean = True
#End Region


    Public ReadOnly Property DataGrid_Busca As JaltaRioDataGrid
        Get
            Return _DataGrid_Busca
        End Get
    End Property

    ''' <summary>
    ''' When the DataGrid is showing, the base ListBox selection is stale, so the grid's current row
    ''' is returned instead.
    ''' </summary>
    Public Overrides ReadOnly Property Item_Selecionado As Linha_Pesquisa_Avancada_Prod_Serv
        Get
            If _DataGrid_Busca IsNot Nothing AndAlso _DataGrid_Busca.Visibility = Visibility.Visible Then
                Return DirectCast(_DataGrid_Busca.SelectedItem, Linha_Pesquisa_Avancada_Prod_Serv)
            Else
                Return MyBase.Item_Selecionado
            End If
        End Get
    End Property

#Region "Construtores"

    ''' <summary>
    ''' Inicializa a tela de buscas genérica.
    ''' </summary>
    ''' <param name="Habilitar_Selecao">
    ''' Este parâmetro serve para habilitar ou desabilitar a seleção de templates na tela.
    ''' </param>
    ''' <param name="UC_Filtro_Simples">
    ''' UserControl que será carregado para criar um filtro.
    ''' Caso seja omitido, o filtro simples não será criado.
    ''' </param>
    ''' <param name="Desconsiderar_Filtros_Gravados">
    ''' Caso esteja como true, é recomendada a utilização do Handler Precisa_Buscar_Inicial para poder carregar os filtros iniciais da busca
    ''' rapidamente, em vez de carregar um filtro vazio para depois carregar o filtro inicial.
    ''' </param>
    Public Sub New(Tipo As Tipo_Busca_Avancada_Prod_Serv,
                    Habilitar_Selecao As Boolean,
                    Nome_Estilo_Borda_Externa As String,
                    Nome_Estilo_Expander_Busca As String,
                    Optional Tela As String = "",
                    Optional Habilita_Opcoes_Filtros As Boolean = True,
                    Optional UC_Filtro_Simples As UserControl = Nothing,
                    Optional Desconsiderar_Filtros_Gravados As Boolean = False,
                    Optional Template_Buscas_Consulta1() As String = Nothing,
                    Optional Template_Buscas_Consulta2() As String = Nothing)

        'Carrega Templates

        MyBase.New("Produtos e Serviços - " & Tipo.Ler_Nome,
                   If(Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, Template_Buscas_Consulta1, Template_Buscas_Consulta2),
                   Nome_Estilo_Expander_Busca,
                   Nome_Estilo_Borda_Externa,
                   "Nome",
                   Define_UserControl_Filtro(Tipo, Habilita_Opcoes_Filtros),
                   Nothing,
                   Nothing,
                   False,
                   False,
                   UC_Filtro_Simples,
                   "",
                   "Últimos Acessados",
                   Define_UserControl_Botoes(Tipo, Desconsiderar_Filtros_Gravados),
                   True,
                   New UC_ProdServ_Busca_Avancada_Opcoes,
                   False,
                   Ambiente.Versao_Shop.Todas,
                   Nothing,
                   Nothing,
                   Nothing,
                   If(Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, "Prod_Serv_Consulta_1", "Prod_Serv_Consulta_2"),
                   Nothing)

        ' Handlers are attached to ListBox_Busca as routed events, so sort changes and mouse-ups
        ' raised by controls inside the item templates bubble up and reach this screen.
        ListBox_Busca.AddHandler(JaltaRioDataGrid.Alterou_OrdenacaoEvent, New RoutedEventHandler(AddressOf DataGrid_Template_Alterou_Ordenacao))
        ListBox_Busca.AddHandler(UIElement.MouseUpEvent, New MouseButtonEventHandler(AddressOf ContentControl_MouseUp))

        ''Inicia o Controlador
        Controlador.Inicializar(Tipo, Tela, Habilita_Opcoes_Filtros)

        ''Se para desconsiderar os filtros gravados, limpa todas as propriedades do Controlador_Filtro
        If Desconsiderar_Filtros_Gravados AndAlso Controlador.Controlador_Filtro_Busca_Avancada IsNot Nothing Then
            ' Clearing the properties here means the search starts from an empty filter instead of
            ' the saved one.
            Controlador.Controlador_Filtro_Busca_Avancada.Limpar_Propriedades()
        End If

        Me.Adiciona_Handler_7_Segundos(Me.Controlador.Controlador_Filtro_Busca_Avancada)

        _Nome_Estilo_Borda_Externa = Nome_Estilo_Borda_Externa
        _Nome_Estilo_Expander = Nome_Estilo_Expander_Busca
        _Tipo_Consulta = Tipo

        ' With no permissions set, the screen uses those of Tela_ProdServ: its type name is mapped
        ' through Ler_Item to a permission screen name and paired with the current user's Ordem.
        If Permissoes_Usuario Is Nothing Then
            Dim Nome_Tela As String = GetType(Tela_ProdServ).Name
            Dim Nome_Atualizado = Nome_Tela.Ler_Item(Of Tela_Nome_Tela_Permissao)(False)
            Permissoes_Usuario = New Permissoes(Nome_Atualizado.Ler_Nome, Ambiente.Usuario_Atual.Instancia.Ordem)
        End If

        If Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1 Then
            _Permite_Abrir_Configuracao_Consulta_1 = Classe_Permissoes_Telas_Configuracao.CONSULTA_PRODUTOS_1_CONF
        ElseIf Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta2 Then
            _Permite_Abrir_Configuracao_Consulta_2 = Classe_Permissoes_Telas_Configuracao.BUSCA_PROD_SERV_2
        End If

        'Seta o foco quando o template DataGrid é selecionado
        AddHandler ListBox_Busca.ItemContainerGenerator.StatusChanged, Sub()
                                                                           If _Focar_Lista Then
                                                                               If ListBox_Busca.ItemContainerGenerator.Status = System.Windows.Controls.Primitives.GeneratorStatus.ContainersGenerated Then
                                                                                   ListBox_Busca.Focus()
                                                                                   ListBox_Busca.Seta_Foco_Item(0)
                                                                                   _Focar_Lista = False
                                                                               End If
                                                                           End If
                                                                       End Sub

        Prepara_Selecao(Nothing, "", Nothing, False, False, True, Habilitar_Selecao)

        ' A template change raised during the setup above would set the flag, so it is cleared
        ' here to keep the first container generation from pulling focus into the list.
        _Focar_Lista = False

        ' This mirrors Define_UserControl_Filtro, which hides the filter control's own options
        ' grid for the same flag.
        If Habilita_Opcoes_Filtros = False Then
            Grid_Opcoes.Visibility = Visibility.Collapsed
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Opens the stock help popup when a mouse-up lands inside one of the two stock help buttons of
    ''' a template.
    ''' </summary>
    Private Sub ContentControl_MouseUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A Static local in an instance method belongs to each screen, so each screen keeps one
        ' help popup and makes a new one only when none exists or the last one is closed.
        Static _stockHelpPopup As Ajuda_Estoque_Busca_Simples_Templates

        ' The click source is usually an inner element of the button, so the search walks up the
        ' visual tree to the enclosing ContentControl and checks its Name.
        Dim Botao As ContentControl = Localiza_Visual_Parent(Of ContentControl)(DirectCast(e.OriginalSource, UIElement), Nothing)

        If Botao IsNot Nothing Then
            If New String() {"B_Ajuda_Estoque_Media", "B_Ajuda_Estoque_Simples"}.Contains(Botao.Name) Then
                If _stockHelpPopup Is Nothing OrElse _stockHelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
                    _stockHelpPopup = New Ajuda_Estoque_Busca_Simples_Templates
                    _stockHelpPopup.Mostrar(Me, Botao, Nothing)
                End If
            End If
        End If

    End Sub

#Region "Template e Ordenação"

#Region "Alterar Templates"

    ''' <summary>
    ''' Handles sort changes from DataGrids inside list templates. Only the Subclasse and Cor
    ''' columns are handled: when the sort path is the code field, the cell template that highlights
    ''' the code is used, otherwise the one that highlights the name, looked up from the column's
    ''' own grid.
    ''' </summary>
    Private Sub DataGrid_Template_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs)
        If TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then
            Dim Coluna As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

            Select Case Coluna.Header
                Case "Subclasse"
                    If e.SortMemberPath = "Codigo_Subclasse" Then
                        Coluna.CellTemplate = Coluna.DataGrid_Pai.FindResource("Template_Subclasse_Destaque_Codigo")
                    Else
                        Coluna.CellTemplate = Coluna.DataGrid_Pai.FindResource("Template_Subclasse_Destaque_Nome")
                    End If
                Case "Cor"
                    If e.SortMemberPath = "Codigo_Cor" Then
                        Coluna.CellTemplate = Coluna.DataGrid_Pai.FindResource("Template_Cor_Destaque_Codigo")
                    Else
                        Coluna.CellTemplate = Coluna.DataGrid_Pai.FindResource("Template_Cor_Destaque_Nome")
                    End If
            End Select
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Shared because it is evaluated in the MyBase.New argument list, before the instance exists.
    ''' Variant 1 gets the Consulta_1 filter and any other variant the Consulta_2 one. Each has its
    ''' options grid collapsed when filter options are disabled.
    ''' </summary>
    Private Shared Function Define_UserControl_Filtro(Tipo As Tipo_Busca_Avancada_Prod_Serv,
                                                      Habilita_Opcoes_Filtros As Boolean) As UserControl
        If Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1 Then
            Dim UC_Filtro_Consulta_1 As New UC_ProdServ_Busca_Avancada_Filtro_Consulta_1
            If Habilita_Opcoes_Filtros = False Then
                UC_Filtro_Consulta_1.Grid_Opcoes_Filtros.Visibility = Visibility.Collapsed
            End If

            Return UC_Filtro_Consulta_1
        Else
            Dim UC_Filtro_Consulta_2 As New UC_ProdServ_Busca_Avancada_Filtro_Consulta_2
            If Habilita_Opcoes_Filtros = False Then
                UC_Filtro_Consulta_2.Grid_Opcoes_Filtros.Visibility = Visibility.Collapsed
            End If
            Return UC_Filtro_Consulta_2
        End If
    End Function

    ''' <summary>
    ''' Returns an additional-buttons control only for a non-1 variant that keeps its saved filters;
    ''' the function-key shortcuts in PreviewKeyDown rely on that control.
    ''' </summary>
    Private Shared Function Define_UserControl_Botoes(Tipo As Tipo_Busca_Avancada_Prod_Serv, Desconsiderar As Boolean) As UserControl
        If Desconsiderar Then
            Return Nothing
        End If

        If Tipo = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1 Then
            Return Nothing
        Else
            Return New UC_ProdServ_Busca_Avancada_Botoes_Adicionais
        End If
    End Function

#End Region


#Region "Template e Ordenação"

    ''' <summary>
    ''' Runs on every template change. It configures the controller for the template and records it
    ''' as Template_Atual, which Exibir_PopUp reads. It then adapts layout, visible control, page
    ''' size, photos and scrolling to the chosen template.
    ''' </summary>
    Private Sub Tela_Busca_Prod_Serv_Avancada_Alterou_Template(Sender As Object, Nome_Template As String) Handles Me.Alterou_Template
        Dim tela = CType(Sender, Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Linha_Pesquisa_Avancada_Prod_Serv, Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ))

        ' Configurar_Busca is called through the sender's controller before Template_Atual is
        ' stored on this screen's controller.
        tela.Controlador.Configurar_Busca(Nome_Template, Nothing)

        Controlador.Template_Atual = Nome_Template

        ' Asks the StatusChanged handler from the constructor to focus the first item once the new
        ' containers are generated.
        _Focar_Lista = True

        If Nome_Template = "ProdServ_Consulta_1_Completa" Or Nome_Template = "ProdServ_Consulta_1_Simples" Then
            ' O Template de lista estava deixando o cabeçalho com buscar na parte inferior da listbox
            ' Para resolver isso, foi necessário mexer na forma que o template estava implementado, na pesquisa de templates sem scroll (que não é o caso), foi necessário ir
            ' no ControlTemplate de todos os templates e trocar a configuração "ScrollViewer.CanContentScroll="False"" por "ScrollViewer.CanContentScroll="True"" para o scroll
            ' funcionar. Caso seja feita a mudança, o bug fica corrigido. Como por hora não sabemos como fica o novo template para a consulta, será deixado o padrão escolhido até
            ' sabermos e deste jeito está funcionando do mesmo jeito (apesar de que para funcionar ao utilizar a consulta, é obrigatório utilizar o mouse).
            tela.ListBox_Busca.ItemsPanel = tela.FindResource("ItemsPanel_Grid")
            ' Both Consulta_1 templates replace the ListBox panel and control template with ones
            ' that have no ScrollViewer and stretch the content vertically.
            tela.ListBox_Busca.Template = tela.FindResource("Template_ListBox_Sem_ScrollViewer")
            tela.ListBox_Busca.VerticalContentAlignment = VerticalAlignment.Stretch
        End If

        tela.Buscar.Focus()

        If _DataGrid_Busca IsNot Nothing Then
            ' ProdServ_Consulta_2_DataGrid is the only template that shows the DataGrid; every
            ' other template shows the ListBox, and exactly one of the two is visible at a time.
            ListBox_Busca.Visibility = If(Nome_Template = "ProdServ_Consulta_2_DataGrid", Visibility.Collapsed, Visibility.Visible)
            _DataGrid_Busca.Visibility = If(Nome_Template = "ProdServ_Consulta_2_DataGrid", Visibility.Visible, Visibility.Collapsed)
        End If

        If _DataGrid_Busca IsNot Nothing AndAlso _DataGrid_Busca.Visibility = Visibility.Visible Then
            ' A page size of zero is used whenever the ListBox is the visible control.
            Quantidade_Pagina_Grid = Calcula_Quantidade_Pagina()
        Else
            Quantidade_Pagina_Grid = 0
        End If

        ' Any template other than Simples3 turns the photo popup off, closes an open popup and
        ' disables horizontal scrolling; Simples3 enables the popup and lets the list scroll
        ' sideways.
        If Nome_Template <> "ProdServ_Consulta_2_Simples3" Then
            _Exibir_PopUp_Foto = False
            If _PopUp_Foto IsNot Nothing Then
                _PopUp_Foto.Fechar()
                _PopUp_Foto = Nothing
            End If

            If Nome_Template = "ProdServ_Consulta_2_Completa2" Then
                ' Completa2 shows photos in the list, so photos for the rows already loaded are
                ' fetched in the background.
                Carregar_Fotos(tela.Controlador)
            End If
            ScrollViewer.SetHorizontalScrollBarVisibility(ListBox_Busca, ScrollBarVisibility.Disabled)
        Else
            _Exibir_PopUp_Foto = True
            ScrollViewer.SetHorizontalScrollBarVisibility(ListBox_Busca, ScrollBarVisibility.Auto)
        End If
    End Sub

    <DebuggerStepThrough()> _
    Private Async Sub Carregar_Fotos(Controlador As Classe_ProdServ_Pesquisa_Avancada)
        Await System.Threading.Tasks.Task.Factory.StartNew(Sub()
                                                               For Each linha In Controlador.Lista
                                                                   Controlador.Pesquisar_Foto(linha)
                                                               Next
                                                           End Sub)
    End Sub

    ''' <summary>
    ''' In reader mode focus goes back to the search box for the next read; otherwise it goes to the
    ''' DataGrid and then to its first focusable element.
    ''' </summary>
    Private Sub Tela_Busca_ProdServ_Avancada_Depois_Pesquisa_Concluida_Foco() Handles Me.Depois_Pesquisa_Concluida_Foco
        If Controlador.Controlador_Configuracoes_Busca_Avancada.USAR_MODO_LEITOR Then
            Buscar.Focus()
        Else
            If _DataGrid_Busca IsNot Nothing Then
                _DataGrid_Busca.Focus()
                _DataGrid_Busca.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))
            End If
        End If
    End Sub

#Region "Eventos"

#Region "Pesquisa Concluida"

    ''' <summary>
    ''' A search replaces the rows, so the per-template settings from Alterou_Template are applied
    ''' again: the horizontal scroll bar, and background photo loading for Completa2.
    ''' </summary>
    Private Sub Tela_Busca_ProdServ_Avancada_Pesquisa_Concluida() Handles _Controlador.Pesquisa_Concluida
        If Me._Controlador.Lista_Tem_Registros Then
            Ocultar_Tela_Sem_Registro()
        End If

        If Me.Templates.SelectedValue IsNot Nothing Then
            If DirectCast(Me.Templates.SelectedValue, Template_Busca).Nome_Template = "ProdServ_Consulta_2_Simples3" Then
                ScrollViewer.SetHorizontalScrollBarVisibility(ListBox_Busca, ScrollBarVisibility.Auto)
            Else
                If DirectCast(Me.Templates.SelectedValue, Template_Busca).Nome_Template = "ProdServ_Consulta_2_Completa2" Then
                    Carregar_Fotos(_Controlador)
                End If
                ScrollViewer.SetHorizontalScrollBarVisibility(ListBox_Busca, ScrollBarVisibility.Disabled)
            End If
        End If

        ' A search by code hides the paging controls.
        If Controlador.Busca_Codigo Then
            SetVisibilidade_Atual(Stack_Pagina, False, Visibility.Collapsed, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Joins the timing entries, one per line, and queues a message box on the UI dispatcher;
    ''' BeginInvoke lets the raiser go on without waiting and works even when the event comes from
    ''' another thread.
    ''' </summary>
    Private Sub ShowLogMessage(tempos As List(Of String)) Handles _Controlador.Tempos
        Dim Message As String = ""

        For Each tempo In tempos
            Message = Message & tempo & vbCrLf
        Next

        Dispatcher.BeginInvoke(Sub() MsgBox(Message))
    End Sub


    Private Sub Tela_Busca_ProdServ_Avancada_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        ' In reader mode Tab is swallowed and always returns focus to the search box.
        If Controlador.Controlador_Configuracoes_Busca_Avancada.USAR_MODO_LEITOR Then
            Select Case e.Key
                Case Key.Tab
                    Buscar.Focus()
                    e.Handled = True
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Loaded fires again each time the screen re-enters the visual tree, so a Static flag, kept
    ''' per instance, runs the setup once and the DataGrid is never added twice.
    ''' </summary>
    Private Sub Tela_Busca_Prod_Serv_Avancada_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Static _isLoaded As Boolean = False

        If _isLoaded Then Exit Sub
        _isLoaded = True

        ' In reader mode the containers and the list leave the tab order, so keyboard focus stays
        ' on the search box.
        If Controlador.Controlador_Configuracoes_Busca_Avancada.USAR_MODO_LEITOR Then
            Grid_Opcoes.Focusable = False

            Grid_Filtro_Simples.Focusable = False

            Grid_Busca.Focusable = False
            ListBox_Busca.Focusable = False
            ListBox_Busca.IsTabStop = False

            Grid_UserControl_Adicional.Focusable = False

            Grid_Buscas.Focusable = False
        End If

        ' The flag ends up False only when it was already False and the variant is not 1; variant
        ' 1 always forces it to True.
        _Focar_Buscar = If(_Focar_Buscar = False AndAlso _Tipo_Consulta <> Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1, False, True)

        ' The first JaltaRioDataGrid in the dictionary is used. If there is none, the screen works
        ' with the ListBox only.
        Dim Resource As ResourceDictionary = DirectCast(Application.LoadComponent(New Uri("/S9_Recursos;component/Buscas_Templates/ProdServ_Consulta_2_DataGrid.xaml", UriKind.Relative)), ResourceDictionary)

        ' Only JaltaRioDataGrid values of the dictionary are considered; FirstOrDefault yields
        ' Nothing when there are none.
        Dim DataGrid_To_Add = DirectCast((From Item In Resource.Values.Cast(Of Object)() Where TypeOf (Item) Is JaltaRioDataGrid).FirstOrDefault, JaltaRioDataGrid)

        If DataGrid_To_Add IsNot Nothing Then
            _DataGrid_Busca = DataGrid_To_Add

            ' The template may already be chosen before Loaded, so the initial visibility follows
            ' it as Alterou_Template would; otherwise the page size is reset to zero for the
            ' ListBox.
            If Me.Templates.SelectedValue IsNot Nothing AndAlso DirectCast(Me.Templates.SelectedValue, Template_Busca).Nome_Template = "ProdServ_Consulta_2_DataGrid" Then
                _DataGrid_Busca.Visibility = Visibility.Visible
                ListBox_Busca.Visibility = Visibility.Collapsed
            Else
                _DataGrid_Busca.Visibility = Visibility.Collapsed
                ListBox_Busca.Visibility = Visibility.Visible
                Quantidade_Pagina_Grid = 0
            End If

            ' The grid shares Grid_Busca with the ListBox; only their Visibility decides which one
            ' the user sees.
            Grid_Busca.Children.Add(DataGrid_To_Add)

            If DataGrid_To_Add.Resources.Count > 0 Then
                Dim Proxy = DirectCast((From Recurso In DataGrid_To_Add.Resources.Values.Cast(Of Object)()
                                        Where TypeOf Recurso Is JaltaRioDataGridBindingProxy
                                        Select Recurso).FirstOrDefault,
                                       JaltaRioDataGridBindingProxy)
                ' The first JaltaRioDataGridBindingProxy among the grid's resources gets the
                ' grid's DataContext as its Data.
                Proxy.Data = DataGrid_To_Add.DataContext
            End If
        End If

        ' The first search runs after the grid is in place, so results can go straight into
        ' whichever control the template shows.
        If Buscar_Ao_Carregar_Tela Then
            Buscar_Clicou_Lupa()
        End If


        If Buscar.IsEnabled Then
            Buscar.Focus()
        End If
    End Sub

    ''' <summary>
    ''' With Alt held, WPF reports the letter in SystemKey rather than Key. Alt+C toggles
    ''' Exibir_Custo and Alt+P toggles Converter_Precos, each only if the list is enabled and its
    ''' shortcut is enabled in the configuration. Without Corporate the standard Corporate message
    ''' is shown instead of toggling.
    ''' </summary>
    Private Sub Tela_Busca_Prod_Serv_Avancada_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Holds Nothing when no additional-buttons control exists, and then the function-key
        ' shortcuts below are skipped.
        Dim UC_Botoes As UC_ProdServ_Busca_Avancada_Botoes_Adicionais = _UserControl_Botoes_Adicionais

        If Teclado.IsKeyDown(Keyboard.PrimaryDevice, Teclado.Teclas_Sistema.Alt) Then
            Select Case e.SystemKey
                Case Key.C
                    If ListBox_Busca.IsEnabled AndAlso Controlador.Controlador_Configuracoes_Busca_Avancada.HABILITA_ATALHO_CUSTO Then
                        If Ambiente.Seguranca.Habilita_Corporate = False Then

                            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Buscar, Nothing, "", TextAlignment.Center, False, True, False)
                        Else
                            Me.Controlador.Exibir_Custo = Not Me.Controlador.Exibir_Custo
                        End If
                    End If
                Case Key.P

                    If ListBox_Busca.IsEnabled AndAlso Controlador.Controlador_Configuracoes_Busca_Avancada.HABILITA_ATALHO_MOEDA_ORIGINAL Then
                        If Ambiente.Seguranca.Habilita_Corporate = False Then

                            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", S9_Ambiente.Ambiente.Sistema.Mensagem_Padrao_Para_Corporate, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Buscar, Nothing, "", TextAlignment.Center, False, True, False)

                        Else
                            Me.Controlador.Converter_Precos = Not Me.Controlador.Converter_Precos
                        End If
                    End If

            End Select
        Else


            Select Case e.Key
                Case Key.Escape
                    ' Escape closes the screen only for variant 1, and only when its close button
                    ' is shown.
                    If Tipo_Consulta = S9_Classes.Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1 Then
                        If Botoes_Controle_Tela.Mostra_Fechar Then

                            Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
                        End If
                    End If
                Case Key.F1

                    ' F1 is marked handled before the help opens, so no other handler also reacts
                    ' to it.
                    e.Handled = True

                    If _Tipo_Consulta = Tipo_Busca_Avancada_Prod_Serv.TipoConsulta1 Then
                        Abrir_Ajuda(S9_Ambiente.Enumerador.Tela_Origem_Logs.BuscaProdServ1)
                    Else
                        Abrir_Ajuda(S9_Ambiente.Enumerador.Tela_Origem_Logs.BuscaProdServ2)
                    End If
            End Select

            ' F4, F6, F9 and F12 mirror the Detalhe_Estoque, Consulta_Detalhada, Observacoes and
            ' Encomenda buttons. Each works only when the buttons control and that button are both
            ' enabled and visible. These checks run after the Escape/F1 block, so its keys pass
            ' through here without a match.
            If UC_Botoes IsNot Nothing Then
                If Not UC_Botoes.IsEnabled Then Exit Sub
                If Not UC_Botoes.IsVisible Then Exit Sub

                Select Case e.Key
                    Case Key.F4
                        If UC_Botoes.Detalhe_Estoque.IsEnabled Then
                            If Not UC_Botoes.Detalhe_Estoque.IsVisible Then Exit Sub
                            UC_Botoes.Abre_Detalhe_Estoque()
                        End If
                    Case Key.F6
                        If UC_Botoes.Consulta_Detalhada.IsEnabled Then
                            If Not UC_Botoes.Consulta_Detalhada.IsVisible Then Exit Sub
                            UC_Botoes.Abre_Consulta_Detalhada()
                        End If
                    Case Key.F9
                        If UC_Botoes.Observacoes.IsEnabled Then
                            If Not UC_Botoes.Observacoes.IsVisible Then Exit Sub
                            UC_Botoes.Abre_Observacoes()
                        End If
                    Case Key.F12
                        If UC_Botoes.Encomenda.IsEnabled Then
                            If Not UC_Botoes.Encomenda.IsVisible Then Exit Sub
                            UC_Botoes.Abre_Encomenda()
                        End If
                End Select
            End If
        End If

    End Sub

#End Region

#Region "PopUpFoto"

    ''' <summary>
    ''' The photo popup works only with the ProdServ_Consulta_2_Simples3 template, only while the
    ''' screen is visible and only once item containers exist. It shows the first selected row. An
    ''' empty selection closes the popup.
    ''' </summary>
    Public Sub Exibir_PopUp(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ListBox_Busca.SelectionChanged
        ' The screen that owns the ListBox is found by walking up from the sender, and the photo
        ' lookup goes through that screen's controller.
        Dim Tela_Busca_PopUp = Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Prod_Serv, Linha_Pesquisa_Avancada_Prod_Serv, Classe_ProdServ_Pesquisa_Avancada, Tela_ProdServ))(DirectCast(sender, ListBox), Nothing)

        ' The controller's Template_Atual, set in Alterou_Template, decides whether the popup can
        ' appear at all.
        If (Controlador.Template_Atual = "ProdServ_Consulta_2_Simples3") = False Then Exit Sub

        If Tela_Busca_PopUp IsNot Nothing Then
            If Tela_Busca_PopUp.IsVisible = False Then Exit Sub
            ' Without generated containers, the popup would have no list element to anchor to.
            If Tela_Busca_PopUp.ListBox_Busca.ItemContainerGenerator.Status <> System.Windows.Controls.Primitives.GeneratorStatus.ContainersGenerated Then Exit Sub


            If Tela_Busca_PopUp.ListBox_Busca.SelectedItems.Count > 0 Then
                If _Exibir_PopUp_Foto Then
                    If _PopUp_Foto Is Nothing Then _PopUp_Foto = New UC_ProdServ_Busca_Avancada_Foto

                    ' Closing the popup clears the reference, so the next selection creates a new
                    ' one. Its close button turns the feature off until Simples3 is chosen again.
                    AddHandler _PopUp_Foto.Closed, Sub() _PopUp_Foto = Nothing
                    AddHandler _PopUp_Foto.Fechar_Click, Sub() _Exibir_PopUp_Foto = False

                    ' With several rows selected, only the first one is shown.
                    Dim Linha = DirectCast(Tela_Busca_PopUp.ListBox_Busca.SelectedItems(0), Linha_Pesquisa_Avancada_Prod_Serv)

                    ' The photo is requested through the controller before the row becomes the
                    ' popup's DataContext.
                    Tela_Busca_PopUp.Controlador.Pesquisar_Foto(Linha)

                    _PopUp_Foto.DataContext = Linha

                    _PopUp_Foto.Mostrar(Tela_Busca_PopUp, Tela_Busca_PopUp.ListBox_Busca, Nothing)
                End If
            Else
                If _PopUp_Foto IsNot Nothing Then
                    _PopUp_Foto.Fechar()
                    _PopUp_Foto = Nothing
                End If
            End If
        End If
    End Sub

#End Region

#Region "Produtos Similares"

    ''' <summary>
    ''' Needs a selected row: its name titles the nested screen and its Ordem becomes the
    ''' controller's Ordem_Pai_Similar. The nested screen is always variant 2, with selection
    ''' enabled and filter options disabled, uses the similar-products filter and sets
    ''' Mostrar_Sem_Estoque to False. It opens over this screen and hands focus back to Buscar.
    ''' </summary>
    Private Sub Tela_Busca_ProdServ_Avancada_Produtos_Similares_Click(
        ) Handles Me.Produtos_Similares_Click
        _Pesquisa_Prod_Serv_Similares = New Tela_Busca_ProdServ_Avancada(
            Tipo_Busca_Avancada_Prod_Serv.TipoConsulta2,
            True,
            _Nome_Estilo_Borda_Externa,
            _Nome_Estilo_Expander,
            "",
            False,
            New UC_ProdServ_Produtos_Similares_Filtro,
            False)

        _Pesquisa_Prod_Serv_Similares.Label_Titulo.Text = Item_Selecionado.Linha_Banco_Dados.Nome & " - Produtos Similares"
        _Pesquisa_Prod_Serv_Similares.UC_Botoes_Adicionais.Visibility = Visibility.Visible
        _Pesquisa_Prod_Serv_Similares.Controlador.Ordem_Pai_Similar = Item_Selecionado.Linha_Banco_Dados.Ordem
        _Pesquisa_Prod_Serv_Similares.Controlador.Controlador_Filtro_Busca_Avancada.Mostrar_Sem_Estoque = False

        _Pesquisa_Prod_Serv_Similares.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Buscar, "", New Thickness(7), Buscar, False, True, True, 0)

    End Sub

    Private Sub _Pesquisa_Prod_Serv_Similares_Terminou_Pesquisa(Cancelado As Boolean,
                                                         Entidade_Selecionada As Linha_Pesquisa_Avancada_Prod_Serv) _
        Handles _Pesquisa_Prod_Serv_Similares.Terminou_Pesquisa
        ' A cancelled nested search leaves this screen open; otherwise the row picked there is
        ' passed on as this screen's selection, so Not Cancelado is always True at that call.
        If Cancelado Then Exit Sub

        Remove_Janela(Not Cancelado,
                      New List(Of Linha_Pesquisa_Avancada_Prod_Serv)({Entidade_Selecionada}))
    End Sub

#End Region

#Region "Abrir Seleção"

    ''' <summary>
    ''' <para>Abre a tela de busca em sobreposição a outra tela sendo relacionada a ela.</para>
    ''' </summary>
    Public Overloads Sub Abrir_Selecao(Container As Grid, Container_Desabilitar As Grid, Retorno_Foco As Control, _
                                       Optional Texto_Inicial As String = "",
                                       Optional Padding_Raiz As Thickness = Nothing,
                                       Optional Retorno_Foco_Cancelamento As Control = Nothing, _
                                       Optional Permite_Selecao_Multipla As Boolean = False,
                                       Optional Mostrar_Chanfro As Boolean = True,
                                       Optional Focar_Buscar As Boolean = True,
                                       Optional Pagina_Busca_Mostrar As Int32 = Nothing)
        ' Nothing for an Int32 is 0, so only an explicit non-zero page is passed on to the
        ' controller as Pagina_Busca_Anterior.
        If Pagina_Busca_Mostrar <> 0 Then Controlador.Pagina_Busca_Anterior = Pagina_Busca_Mostrar

        MyBase.Abrir_Selecao(Container, Container_Desabilitar, Retorno_Foco, Texto_Inicial, Padding_Raiz, Retorno_Foco_Cancelamento, Permite_Selecao_Multipla, Mostrar_Chanfro, Focar_Buscar, True, True)
    End Sub

#End Region

    ''' <summary>
    ''' For the main DataGrid, each grouping column swaps its cell template to match the field it is
    ''' sorted by. Sorting the Classe column by Codigo_Classe selects
    ''' Template_Classe_Destaque_Codigo; any other sort path selects Template_Classe_Destaque_Nome.
    ''' The three Pesquisa columns are matched against header names read from
    ''' Ambiente.Configuracao_Produto when this runs, which VB allows in a Select Case.
    ''' </summary>
    Private Sub _DataGrid_Busca_Alterou_Ordenacao(sender As Object, e As Alterou_OrdenacaoEventArgs) _
        Handles _DataGrid_Busca.Alterou_Ordenacao
        If Not TypeOf e.Coluna Is JaltaRioDataGridColuna_Template Then Exit Sub

        Dim Coluna As JaltaRioDataGridColuna_Template = DirectCast(e.Coluna, JaltaRioDataGridColuna_Template)

        Select Case Coluna.Header
            Case "Classe"
                If e.SortMemberPath = "Codigo_Classe" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Classe_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Classe_Destaque_Nome")
                End If
            Case "Subclasse"
                If e.SortMemberPath = "Codigo_Subclasse" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Subclasse_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Subclasse_Destaque_Nome")
                End If
            Case "Grupo"
                If e.SortMemberPath = "Codigo_Grupo" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Grupo_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Grupo_Destaque_Nome")
                End If
            Case "Familia"
                If e.SortMemberPath = "Codigo_Familia" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Familia_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Familia_Destaque_Nome")
                End If
            Case Ambiente.Configuracao_Produto.PESQUISA_1
                If e.SortMemberPath = "Codigo_Pesquisa_1" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_1_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_1_Destaque_Nome")
                End If
            Case Ambiente.Configuracao_Produto.PESQUISA_2
                If e.SortMemberPath = "Codigo_Pesquisa_2" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_2_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_2_Destaque_Nome")
                End If
            Case Ambiente.Configuracao_Produto.PESQUISA_3
                If e.SortMemberPath = "Codigo_Pesquisa_3" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_3_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Pesquisa_3_Destaque_Nome")
                End If
            Case "Fabricante"
                If e.SortMemberPath = "Codigo_Fabricante" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Fabricante_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Fabricante_Destaque_Nome")
                End If
            Case "Localizacao"
                If e.SortMemberPath = "Codigo_Localizacao" Then
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Localizacao_Destaque_Codigo")
                Else
                    Coluna.CellTemplate = _DataGrid_Busca.FindResource("Template_Localizacao_Destaque_Nome")
                End If
        End Select
    End Sub

    Private Sub _DataGrid_Busca_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) _
        Handles _DataGrid_Busca.MouseDoubleClick
        ' Double-clicks outside a cell, as the helper reports it, do not select.
        If Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then
            Me.Selecionar()
        End If
    End Sub

    Private Sub _DataGrid_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles _DataGrid_Busca.PreviewKeyDown
        If e.Key = Key.Enter Then
            ' Enter does nothing without a selected row. With one, it is marked handled so the
            ' grid's own Enter handling does not run, and all selected rows are returned only
            ' while B_Editar_Busca is collapsed.
            If _DataGrid_Busca.SelectedItem Is Nothing Then Exit Sub

            e.Handled = True

            If B_Editar_Busca.Visibility = Visibility.Collapsed Then
                Me.Selecionar(New List(Of Linha_Pesquisa_Avancada_Prod_Serv)(_DataGrid_Busca.SelectedItems.Cast(Of Linha_Pesquisa_Avancada_Prod_Serv)()))
            End If
        End If
    End Sub

#Region "Selecionar"
    ''' <summary>
    ''' While the DataGrid is showing, every selected grid row is returned; otherwise the base
    ''' ListBox selection is used.
    ''' </summary>
    Protected Overrides Sub Selecionar()

        If _DataGrid_Busca IsNot Nothing AndAlso _DataGrid_Busca.Visibility = Visibility.Visible Then
            Selecionar(New List(Of Linha_Pesquisa_Avancada_Prod_Serv)(_DataGrid_Busca.SelectedItems.Cast(Of Linha_Pesquisa_Avancada_Prod_Serv)()))
        Else
            MyBase.Selecionar()
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Page size is the number of 27-pixel rows that fit. For example, a grid 272 pixels high gives
    ''' 270 \ 27 = 10 rows. An ActualHeight of 0 before layout gives -2, and then the height of
    ''' Grid_Busca is used. A result of 0 or less returns 0.
    ''' </summary>
    Private Function Calcula_Quantidade_Pagina() As Int32

        Dim Altura_Linha As Int32 = 27

        Dim Quantidade_Pagina As Int32 = 0

        If Altura_Linha > 0 Then
            ' The 2 pixels taken off the control's height are kept out of the row count.
            Dim Altura_Grid As Double = If(DataGrid_Busca Is Nothing, ListBox_Busca.ActualHeight - 2, DataGrid_Busca.ActualHeight - 2)

            If Altura_Grid = -2 Then Altura_Grid = Grid_Busca.ActualHeight

            Dim Alturas_Calculada As Int32 = CLng(Altura_Grid) \ Altura_Linha

            If Alturas_Calculada > 0 Then
                Quantidade_Pagina = Alturas_Calculada
            End If
        End If

        Return Quantidade_Pagina
    End Function

    Protected Overrides Sub Pesquisar(Optional ByVal Texto_Buscar As String = "", Optional ByVal Proxima As Boolean = False, Optional ByVal Anterior As Boolean = False, Optional Ignorar_Recentes As Boolean = False)
        ' The page size is recomputed before every DataGrid search, because the grid's height may
        ' have changed since the last one.
        If DirectCast(Me.Templates.SelectedValue, Template_Busca).Nome_Template = "ProdServ_Consulta_2_DataGrid" Then
            Quantidade_Pagina_Grid = Calcula_Quantidade_Pagina()
        End If

        MyBase.Pesquisar(Texto_Buscar, Proxima, Anterior, Ignorar_Recentes)
    End Sub

#End Region


End Class
