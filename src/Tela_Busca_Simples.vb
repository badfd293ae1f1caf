' Runs a WPF search screen over a data controller: the typed text goes to Pesquisar, and the
' controller's Pesquisa_Concluida event comes back to Conclui_Pesquisar, which sets up paging, the
' overlays and focus. The same screen works in two modes: edit mode opens an on-demand edit screen
' for the chosen row, and selection mode hands the chosen rows back to the caller through the
' Terminou_Pesquisa events. In selection mode, Abrir_Selecao stores its arguments and animates the
' screen in, Loaded replays them into Prepara_Selecao, and Selecionar or Escape ends in
' Remove_Janela, which animates out, raises the result event and returns focus. The
' Abrindo_Selecao flag is shared by the key, click and double-click handlers so that only one edit
' screen opens at a time. Ocultar_Espera_Circular_Abrir_Tela_Edicao clears that flag when it hides
' the opening spinner.
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Classe_Dados is the controller that runs the queries and raises Pesquisa_Concluida,
''' Entidade_Pesquisa is the row type listed in ListBox_Busca and returned to callers, and
''' Tipo_Tela_Edicao is the edit screen built lazily by the Tela_Edicao property.
''' </summary>
Public Class Tela_Busca_Simples(Of Tipo_Contexto As S9DbContext, Entidade As {New, BindableBase, INotifyPropertyChanged}, Entidade_Pesquisa As {Class, New}, Classe_Dados As {S9Classe_Dados(Of Entidade), IClasse_Dados_Busca_Simples}, Tipo_Tela_Edicao As {UserControl, ITela_Edicao_Local, New})
    Inherits Tela_Busca_Simples
    Implements INotifyPropertyChanged, ITela_Busca_Simples_Controlador(Of Classe_Dados, Entidade)

#Region "Classe de configuração de filtros do ultimo layout de busca simples utilizado"
    ''' <summary>
    ''' Filter-settings record used only to remember which result template was last chosen on this
    ''' screen; Troca_Template writes it when it is asked to save.
    ''' </summary>
    Private Class Classe_Configuracoes_Filtros_Ultimo_Layout_Utilizado
        Inherits S9_Classe_Dados.Classe_Configuracoes_Filtros

        Sub New(Nome_Tela As String)
            ' Builds the base record from the current connection, the ArqID path, the Ordem of the
            ' current filial, the Ordem of the current user and the screen name; the last three
            ' arguments are fixed values.
            MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela, "", True)
        End Sub

        Public Property ULTIMO_LAYOUT_UTILIZADO As String
            Get
                ' Reads the stored value through Valor_Campo, passing "" as the second argument;
                ' Troca_Template follows each write with Gravar_Lista.
                Return Valor_Campo("ULTIMO_LAYOUT_UTILIZADO", "")
            End Get
            Set(value As String)
                Valor_Campo("ULTIMO_LAYOUT_UTILIZADO", Nothing) = value
            End Set
        End Property
    End Class
#End Region

#Region "Campos"
    ''' <summary>
    ''' When set, the Tela_Edicao getter calls this factory instead of New Tipo_Tela_Edicao to build
    ''' the edit screen.
    ''' </summary>
    Private _Callback_Inicializacao As Func(Of Tipo_Tela_Edicao)
    Private _Controlador_Filtros As Classe_Configuracoes_Filtros_Ultimo_Layout_Utilizado
    Private _Nome_Estilo_Expander_Busca As String
    Private _Nome_Estilo_Borda_Externa As String
    ''' <summary>
    ''' When True, the next Conclui_Pesquisar puts focus in Buscar and then resets the flag to
    ''' False, so every later search focuses the first result instead.
    ''' </summary>
    Protected _Focar_Buscar As Boolean
    ''' <summary>
    ''' When True, Escape calls Fechar even if the cancel button is visible, instead of ending the
    ''' selection through Remove_Janela.
    ''' </summary>
    Private _Fechar_Ao_Sair As Boolean
    Private _Executando_Recentes As Boolean
    ''' <summary>
    ''' Cleared at the end of Conclui_Pesquisar once a search result has been applied to the screen.
    ''' </summary>
    Private _Executando As Boolean
    Private _UserControl_Filtro As UserControl
    Private _UserControl_Adicional As UserControl
    Private _UserControl_Abas_Laterais As UserControl
    Private _UserControl_Filtro_Simples As UserControl
    Private _UserControl_Expander_Cabecalho As UserControl
    Private _UserControl_Conteudo_Adicional As UserControl
    Protected _UserControl_Botoes_Adicionais As UserControl
    ''' <summary>
    ''' Spinner overlaid on Tela_Principal while the edit screen opens; hiding it through
    ''' Ocultar_Espera_Circular_Abrir_Tela_Edicao is what clears Abrindo_Selecao.
    ''' </summary>
    Private _Espera_Circular_Abrir_Tela_Edicao As Espera_Circular
    Private _Espera_Busca_Interna As Espera_Circular
    Private _Executando_Espera_Busca_Interna As Boolean
    Private _Tela_Sem_Registro As Tela_Sem_Registro
    Private _Executando_Animacao_Tela_Sem_Registro As Boolean
    ''' <summary>
    ''' Name of the Entidade_Pesquisa property whose value B_Editar_Busca_Click stores as the text
    ''' of a recent access; if no property has this name, GetProperty returns Nothing and reading it
    ''' fails.
    ''' </summary>
    Private _Nome_Campo_Relevante As String
    ''' <summary>
    ''' When True, double-clicking a recent item reruns a text search with its Codigo_String, and
    ''' editing a row does not record a recent access.
    ''' </summary>
    Private _Recentes_Salva_Busca As Boolean
    ''' <summary>
    ''' Selection mode, set by Prepara_Selecao: Selecionar only acts when this is True, and a
    ''' double-click selects the row instead of editing it.
    ''' </summary>
    Private _Somente_Busca As Boolean
    Private _Container As Grid
    Private _Container_Desabilitar As Grid
    ''' <summary>
    ''' Focus target after a successful selection; _Retorno_Foco_Cancelamento is the target after a
    ''' cancel.
    ''' </summary>
    Private _Retorno_Foco As Control
    Private _Retorno_Foco_Cancelamento As Control
    ''' <summary>
    ''' Initial search text, kept so that Loaded can replay it into Prepara_Selecao.
    ''' </summary>
    Private _Texto_Inicial As String
    ''' <summary>
    ''' Timestamp taken just before the edit screen is asked to load a row in B_Editar_Busca_Click.
    ''' </summary>
    Public Tempo_Total As Date
#End Region

#Region "Propriedades"
    Public ReadOnly Property UserControl_Filtro As UserControl
        Get
            Return _UserControl_Filtro
        End Get
    End Property

    Public ReadOnly Property UserControl_Filtro_Simples As UserControl
        Get
            Return _UserControl_Filtro_Simples
        End Get
    End Property

    ''' <summary>
    ''' Because this field is declared WithEvents, assigning it through Controlador moves the
    ''' Handles bindings (Conclui_Pesquisar and _Controlador_PropertyChanged) to the new object.
    ''' </summary>
    Protected WithEvents _Controlador As Classe_Dados

    Public Property Controlador As Classe_Dados Implements ITela_Busca_Simples_Controlador(Of Classe_Dados, Entidade).Controlador
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Dados)
            _Controlador = value
        End Set
    End Property

    ''' <summary>
    ''' Auto-property; the code also uses its backing field _Controlador_Recentes directly. When it
    ''' is Nothing, recording recent accesses is skipped in B_Editar_Busca_Click and in the
    ''' recent-list double-click.
    ''' </summary>
    Public Property Controlador_Recentes As Classe_Ultimos_Acessos

    Private _Tela_Edicao As Tipo_Tela_Edicao
    Public Property Tela_Edicao As Tipo_Tela_Edicao
        Get
            ' Builds the edit screen on first read, using the factory if one was given and New
            ' otherwise.
            If _Tela_Edicao Is Nothing Then
                If _Callback_Inicializacao Is Nothing Then
                    _Tela_Edicao = New Tipo_Tela_Edicao
                Else
                    _Tela_Edicao = _Callback_Inicializacao()
                End If
                ' Configura(Me) runs only for a screen built here; a screen assigned through the
                ' setter is stored as is and is not configured by this property.
                _Tela_Edicao.Configura(Me)
            End If

            Return _Tela_Edicao
        End Get
        Set(value As Tipo_Tela_Edicao)
            _Tela_Edicao = value
        End Set
    End Property

    Private _UC_Botoes_Adicionais As UserControl
    Public Property UC_Botoes_Adicionais As UserControl
        Get
            Return _UC_Botoes_Adicionais
        End Get
        Set(value As UserControl)
            _UC_Botoes_Adicionais = value
        End Set
    End Property
    ''' <summary>
    ''' Re-entry guard set while an edit screen or a recent item is being opened; while it is True,
    ''' KeyDown, B_Novo_Busca_Click, B_Editar_Busca_Click and the recent double-click return early.
    ''' </summary>
    Private Property Abrindo_Selecao As Boolean
#End Region

#Region "Events"
    '''<Summary>
    ''' Ao modificar este Handler é necessário modificar as outras sobrecargas de Handlers.
    '''</Summary>
    Public Event Terminou_Pesquisa_Selecao_Multipla(Cancelado As Boolean, Entidades_Selecionadas As List(Of Entidade_Pesquisa))
    ''' <summary>
    ''' Raised by Remove_Janela when the list is in Single mode, with Cancelado = Not Sucesso and
    ''' the first of the given entities, or Nothing if the list is Nothing or empty.
    ''' </summary>
    Public Event Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Entidade_Pesquisa)

    ''' <summary>
    ''' Raised by every Troca_Template call, including calls that do not save, with the name of the
    ''' applied template.
    ''' </summary>
    Public Event Alterou_Template(ByVal Sender As Object, Nome_Template As String)

#End Region

#Region "Propriedades do tipo observable collection"
    ''' <summary>
    ''' When True, Remove_Tela moves focus into the simple filter control if the result list is
    ''' empty.
    ''' </summary>
    Public Property Focar_UC_Filtro_Simples As Boolean

    Private _Usar_Wrap_Panel As Boolean

    Public Property Usar_Wrap_Panel As Boolean
        Get
            Return _Usar_Wrap_Panel
        End Get
        Set(value As Boolean)
            _Usar_Wrap_Panel = value
        End Set
    End Property


    Dim _Permissoes_Usuario As S9_Classes.Permissoes
    Public Property Permissoes_Usuario As S9_Classes.Permissoes
        Get
            Return _Permissoes_Usuario
        End Get
        Set(value As S9_Classes.Permissoes)
            _Permissoes_Usuario = value
        End Set
    End Property

    Private _Permite_Arrastar As Boolean
    Public Property Permite_Arrastar As Boolean
        Get
            Return _Permite_Arrastar
        End Get
        Set(value As Boolean)
            _Permite_Arrastar = value
        End Set
    End Property

    Private _Estilo_Borda_Fundo_Modulo As Ambiente.Estilo_Borda_Fundo_Modulos
    Public Property Estilo_Borda_Fundo_Modulo() As Ambiente.Estilo_Borda_Fundo_Modulos
        Get
            Return _Estilo_Borda_Fundo_Modulo
        End Get
        Set(ByVal value As Ambiente.Estilo_Borda_Fundo_Modulos)
            _Estilo_Borda_Fundo_Modulo = value
        End Set
    End Property

#End Region

#Region "Propriedades que remetem a implementação de ITela_Busca_Simples_Controlador ao Controlador"
    Private _Quantidade_Pagina_Grid As Integer
    Protected Property Quantidade_Pagina_Grid As Integer
        Get
            Return _Quantidade_Pagina_Grid
        End Get
        Set(value As Integer)
            _Quantidade_Pagina_Grid = value
        End Set
    End Property
#End Region

#Region "Eventos Específicos"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Depois_Pesquisa_Concluida_Foco()
    Public Event Produtos_Similares_Click()

#End Region

#Region "Propriedades que recebem valor"
    Private _Popup_Aberto As Boolean
    Public Property Popup_Aberto As Boolean
        Get
            Return _Popup_Aberto
        End Get
        Set(ByVal value As Boolean)
            ' PropertyChanged is raised on every assignment, even when the value does not change.
            _Popup_Aberto = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Popup_Aberto"))
        End Set
    End Property

    Public ReadOnly Property Nome_Estilo_Expander_Busca As String
        Get
            Return _Nome_Estilo_Expander_Busca
        End Get
    End Property
    Public ReadOnly Property Nome_Estilo_Borda_Externa As String
        Get
            Return _Nome_Estilo_Borda_Externa
        End Get
    End Property

    ''' <summary>
    ''' Returns SelectedItem, which in Extended selection mode is only the first selected row;
    ''' Selecionar reads SelectedItems instead.
    ''' </summary>
    Public Overridable ReadOnly Property Item_Selecionado As Entidade_Pesquisa
        Get
            Return ListBox_Busca.SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' Must be set before Troca_Template runs, because that method reads Count and indexes this
    ''' collection by the template position.
    ''' </summary>
    Public Property Lista_Templates As ObservableCollection(Of Template_Busca)
    Private _Localizacao_PK As Localizacoes_PK
    Public Property Localizacao_PK() As Localizacoes_PK
        Get
            Return _Localizacao_PK
        End Get
        Set(value As Localizacoes_PK)
            _Localizacao_PK = value
        End Set
    End Property

    Private _Layout_Utilizar As String
    ''' <summary>
    ''' Returns _Layout_Utilizar.
    ''' </summary>
    Public ReadOnly Property Layout_Inicial As String
        Get
            Return _Layout_Utilizar
        End Get
    End Property
#End Region

#Region "Usados somente para Internet"
    ''' <summary>
    ''' These three are set by Abrir_Selecao and replayed by the Loaded handler into
    ''' Prepara_Selecao.
    ''' </summary>
    Private Property _Pesquisar As Boolean
    Private Property _Controle As Boolean
    Private Property _Permite_Selecao_Multipla As Boolean
#End Region

#Region "Métodos"
    ''' <summary>
    ''' Makes every change on the filter settings object reset Buscar's seven-second timer.
    ''' </summary>
    Public Overloads Sub Adiciona_Handler_7_Segundos(Controlador_Filtro As Classe_Configuracoes_Filtros)
        ' A Static local in an instance method is per instance, so only the first filter passed to
        ' a given screen gets the handler and later calls return at once, even when they pass a
        ' different filter.
        Static Handler7SegundosAdicionado As Boolean

        If Handler7SegundosAdicionado Then Exit Sub
        Handler7SegundosAdicionado = True

        ' The cast throws if the filter object is not this JaltaRioClasse_Dados type. After it
        ' succeeds, every PropertyChanged on the filter calls Buscar.Reseta_7_Segundos.
        AddHandler CType(Controlador_Filtro, JaltaRioClasse_Dados(Of S9_Classe_Dados.Configuracoes_Filtros, S9DbContext)).PropertyChanged, Sub()
                                                                                                                                               Buscar.Reseta_7_Segundos()
                                                                                                                                           End Sub
    End Sub

    ''' <summary>
    ''' Switches the screen to selection mode: hides New and Edit, optionally shows Select and
    ''' Cancel, sets the selection mode, stores the focus targets and runs the first search.
    ''' </summary>
    Public Overloads Sub Prepara_Selecao(Optional Retorno_Foco As Control = Nothing,
                                         Optional Texto_Inicial As String = "",
                                         Optional Retorno_Foco_Cancelamento As System.Windows.Controls.Control = Nothing,
                                         Optional Permite_Selecao_Multipla As Boolean = False,
                                         Optional Pesquisar As Boolean = True,
                                         Optional Fechar_Ao_Sair As Boolean = False,
                                         Optional Mostrar_Botoes_Selecao As Boolean = True)
        'Configura a Tela para Seleção.
        _Somente_Busca = True
        ' Read by the Escape key handler to choose between Remove_Janela and Fechar.
        _Fechar_Ao_Sair = Fechar_Ao_Sair
        B_Novo_Busca.Visibility = Visibility.Collapsed
        B_Editar_Busca.Visibility = Visibility.Collapsed
        If Mostrar_Botoes_Selecao Then
            B_Cancelar_Buscar.Visibility = Visibility.Visible
            B_Selecionar_Buscar.Visibility = Visibility.Visible
        End If

        'Permite selecionar vários itens ao mesmo tempo.
        If Permite_Selecao_Multipla Then
            ' Extended allows Ctrl and Shift multi-select, and it also makes Remove_Janela raise
            ' Terminou_Pesquisa_Selecao_Multipla instead of Terminou_Pesquisa.
            ListBox_Busca.SelectionMode = SelectionMode.Extended
            Borda_Aviso.Visibility = Visibility.Visible
        Else
            ListBox_Busca.SelectionMode = SelectionMode.Single
            Borda_Aviso.Visibility = Visibility.Collapsed
        End If

        _Retorno_Foco = Retorno_Foco
        ' The cancel target falls back to the success target: Prepara_Selecao(txtCliente) with no
        ' cancel control returns focus to txtCliente on both Select and Escape.
        _Retorno_Foco_Cancelamento = If(Retorno_Foco_Cancelamento Is Nothing, _Retorno_Foco, Retorno_Foco_Cancelamento)
        _Texto_Inicial = Texto_Inicial
        Buscar.Text = Texto_Inicial

        ' Selection mode always pages 20 rows, and the controller becomes the DataContext, so the
        ' XAML bindings read its list and paging state.
        _Controlador.Qtde_Por_Pagina = 20
        Me.DataContext = _Controlador

        'Faz a primeira pesquisa.
        If Pesquisar Then
            ' Runs the first search with the initial text exactly as a click on the magnifier
            ' would.
            Buscar_Clicou_Lupa()
        End If
    End Sub

    ''' <summary>
    ''' Shows this screen as a framed selection popup inside Container. Only the arguments are
    ''' stored here; Prepara_Selecao runs later from Loaded, because _Controle is set to True.
    ''' </summary>
    Public Sub Abrir_Selecao(Container As Grid,
                             Container_Desabilitar As Grid,
                             Retorno_Foco As Control,
                             Optional Texto_Inicial As String = "",
                             Optional Padding_Raiz As Thickness = Nothing,
                             Optional Retorno_Foco_Cancelamento As Control = Nothing,
                             Optional Permite_Selecao_Multipla As Boolean = False,
                             Optional Mostrar_Chanfro As Boolean = True,
                             Optional Focar_Buscar As Boolean = True,
                             Optional Permite_Arrastar As Boolean = True,
                             Optional Pesquisar As Boolean = True)

        _Focar_Buscar = Focar_Buscar

        _Texto_Inicial = Texto_Inicial
        _Retorno_Foco_Cancelamento = Retorno_Foco_Cancelamento
        _Retorno_Foco = Retorno_Foco

        _Permite_Selecao_Multipla = Permite_Selecao_Multipla
        ' Tells the Loaded handler to call Prepara_Selecao with the values stored above.
        _Controle = True
        _Pesquisar = Pesquisar

        'Crap, coloquei para esconder bordas eu tive a necessidade de esconder as abas laterais.
        Grid_Abas_Laterais.Visibility = Visibility.Collapsed

        ' The popup is not a module window, so close, dock, maximize and minimize are hidden;
        ' dragging follows Permite_Arrastar.
        Botoes_Controle_Tela.Mostra_Fechar = False
        Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        Botoes_Controle_Tela.Mostrar_Chanfro = True
        Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False
        Botoes_Controle_Tela.Mostra_Minimizar = False
        _Permite_Arrastar = Permite_Arrastar
        Botoes_Controle_Tela.Permitir_Arrastar = Permite_Arrastar
        ' The many-results warning stays hidden until Conclui_Pesquisar decides, from the page
        ' number, whether to show it.
        Modulo_Visibilidade.SetVisibilidade_Atual(Muitos_Resultados, Visibility.Collapsed, Nothing)


        _Container = Container
        _Container_Desabilitar = Container_Desabilitar

        ' Thickness is a structure, so Nothing means 0,0,0,0; an explicit all-zero padding is
        ' therefore also replaced by 30,25,30,25.
        If Padding_Raiz = Nothing Then
            Padding_Raiz = New Thickness(30.0, 25.0, 30.0, 25.0)
        End If

        Padding = Padding_Raiz

        ' Animates the screen into Container and disables Container_Desabilitar, passing
        ' Mostrar_Chanfro to the animation.
        Modulo_Animacoes.Exibir_Tela(Me,
                                     _Container,
                                     _Container_Desabilitar,
                                     True,
                                     300, 0,
                                     True,
                                     Nothing,
                                     Nothing,
                                     Mostrar_Chanfro,
                                     Nothing)
    End Sub

    Private Sub B_Selecionar_Buscar_Click() Handles B_Selecionar_Buscar.Click
        Selecionar()
    End Sub

    ''' <summary>
    ''' Collects every selected row; Cast throws InvalidCastException if a row is not of type
    ''' Entidade_Pesquisa.
    ''' </summary>
    Protected Overridable Sub Selecionar()
        Dim Itens_Selecionados As New List(Of Entidade_Pesquisa)(ListBox_Busca.SelectedItems.Cast(Of Entidade_Pesquisa))

        Selecionar(Itens_Selecionados)
    End Sub

    Protected Sub Selecionar(Itens As System.Collections.Generic.IList(Of Entidade_Pesquisa))
        ' Selection is accepted only in selection mode, and only while the Select button is
        ' enabled and visible, so Enter and double-click follow the button's state.
        If Not _Somente_Busca Then Exit Sub
        If Not B_Selecionar_Buscar.IsEnabled Then Exit Sub
        If B_Selecionar_Buscar.Visibility <> Visibility.Visible Then Exit Sub

        'Se não existir pelo menos um item selecionado, exibo uma mensagem alertando ao usuário que é necessário selecionar pelo menos um item.
        If Itens.Count = 0 Then
            ' With zero items the screen stays open and only shows a warning dialog, so no result
            ' event is raised.
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Você não selecionou nenhum item.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        'Adicionado porque objeto não utilizado não retornava o que queria antes de ser fechada.
        Call Remove_Janela(True, Itens)
    End Sub

    ''' <summary>
    ''' Closes the selection popup and reports the result; Sucesso = False means the user cancelled,
    ''' and the entity list may then be Nothing.
    ''' </summary>
    Protected Sub Remove_Janela(Sucesso As Boolean, Entidades_Selecionadas As System.Collections.Generic.IList(Of Entidade_Pesquisa))
        ' Per-instance guard that stops a second close, such as Escape pressed during the hide
        ' animation, until the animation callback clears it.
        Static RemovendoJanela As Boolean
        If RemovendoJanela Then Exit Sub
        RemovendoJanela = True

        ' The result events are raised only after the hide animation ends, inside its callback.
        Modulo_Animacoes.Ocultar_Tela(Me, 250, 0, True, Sub()
                                                            RemovendoJanela = False

                                                            ' The event is chosen by the list's SelectionMode,
                                                            ' not by how many items came in, so a multi-select
                                                            ' screen raises the multiple-selection event even
                                                            ' for one row.
                                                            If ListBox_Busca.SelectionMode = SelectionMode.Extended Then
                                                                RaiseEvent Terminou_Pesquisa_Selecao_Multipla(Not Sucesso, Entidades_Selecionadas)
                                                            Else
                                                                Dim Entidade_Selecionada As Entidade_Pesquisa = Nothing

                                                                If Not Entidades_Selecionadas Is Nothing AndAlso Entidades_Selecionadas.Count > 0 Then Entidade_Selecionada = Entidades_Selecionadas(0)
                                                                RaiseEvent Terminou_Pesquisa(Not Sucesso, Entidade_Selecionada)
                                                            End If

                                                            'Elimina o Foco Na Busca.
                                                            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                                                                           ' Focus is restored through the dispatcher, after
                                                                                                           ' the event handlers have run, so it is not taken
                                                                                                           ' back by whatever they focus.
                                                                                                           If Sucesso Then
                                                                                                               If Not _Retorno_Foco Is Nothing Then _Retorno_Foco.Focus()
                                                                                                           Else
                                                                                                               If Not _Retorno_Foco_Cancelamento Is Nothing Then _Retorno_Foco_Cancelamento.Focus()
                                                                                                           End If
                                                                                                       End Sub)
                                                        End Sub, False, Nothing)
    End Sub

#End Region

#Region "Métodos que implementam propriedades abstratas"
    ''' <summary>
    ''' Keyboard shortcuts for the whole screen: F1 opens help, F3 focuses Buscar, F5 creates a new
    ''' record, F7 and F8 change page, and Escape closes the screen.
    ''' </summary>
    Private Sub Tela_Busca_Simples_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' While an edit screen is opening, no key is handled, so keys reach the other handlers.
        If Abrindo_Selecao Then Exit Sub
        ' Keys are marked handled by default; only keys that fall through to Case Else are
        ' released back to WPF.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                Dim Tela_Origem As S9_Ambiente.Enumerador.Tela_Origem_Logs
                Try
                    ' Reads Tela_Enum by late binding; if the edit screen has no such member, the
                    ' exception is swallowed and Tela_Origem keeps its default value.
                    Tela_Origem = CObj(Tela_Edicao).Tela_Enum
                Catch ex As Exception

                End Try

                ' Help is opened for the screen's own origin only when one was read and it is not
                ' Nenhuma; otherwise the Desconhecido help page opens.
                If Not Tela_Edicao Is Nothing _
                    AndAlso IsNumeric(Tela_Origem) _
                    AndAlso Tela_Origem <> S9_Ambiente.Enumerador.Tela_Origem_Logs.Nenhuma Then

                    Arquivos_Ajuda.Abrir_Ajuda(Tela_Origem)
                Else
                    Arquivos_Ajuda.Abrir_Ajuda(S9_Ambiente.Enumerador.Tela_Origem_Logs.Desconhecido)
                End If

            Case Key.F3 'Busca.
                If Buscar.IsEnabled Then Buscar.Focus()
            Case Key.F5 'Adicionar.
                If B_Novo_Busca.Visibility = Visibility.Visible And B_Novo_Busca.IsEnabled Then Call B_Novo_Busca_Click()
            Case Key.F7 'Voltar.
                If Stack_Pagina.Visibility = Visibility.Visible And Button_Volta_Pagina.IsEnabled Then Call Botao_Volta_Pagina_Click()
            Case Key.F8 'Próximo.
                If Stack_Pagina.Visibility = Visibility.Visible And Button_Avanca_Pagina.IsEnabled Then Call Botao_Avanca_Pagina_Click()
            Case Key.Escape 'Fecha a tela.
                ' Escape with the cancel button visible ends the selection as cancelled, raising
                ' Terminou_Pesquisa with Cancelado True; otherwise, or when _Fechar_Ao_Sair is
                ' set, it calls Fechar(False).
                If B_Cancelar_Buscar.Visibility = Visibility.Visible And Not _Fechar_Ao_Sair Then
                    Call Remove_Janela(False, Nothing)
                Else
                    Call Fechar(False)
                End If
            Case Else
                e.Handled = False

        End Select
    End Sub

    ''' <summary>
    ''' Enter is taken in the preview phase, before the ListBox processes it, and acts only when a
    ''' row is selected.
    ''' </summary>
    Private Sub ListBox_Busca_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles ListBox_Busca.PreviewKeyDown
        If e.Key = Key.Enter Then
            If ListBox_Busca.SelectedItem Is Nothing Then Exit Sub

            e.Handled = True
            ' A collapsed Edit button marks selection mode, so Enter selects instead of editing.
            If B_Editar_Busca.Visibility = Visibility.Collapsed Then
                B_Selecionar_Buscar_Click()
            Else
                Call B_Editar_Busca_Click()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only popups opened through Abrir_Selecao apply their stored selection settings here, always
    ''' with Fechar_Ao_Sair False and the selection buttons shown.
    ''' </summary>
    Private Sub Tela_Busca_Simples_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _Controle Then
            Prepara_Selecao(_Retorno_Foco, _Texto_Inicial, _Retorno_Foco_Cancelamento, _Permite_Selecao_Multipla, _Pesquisar, False, True)
        End If

        ' This guard sits after the Prepara_Selecao call, so the selection setup and its search
        ' run on every Loaded, while the focus step below runs once per instance.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        ' Only edit mode puts focus in Buscar here; in selection mode Conclui_Pesquisar decides
        ' focus through _Focar_Buscar.
        If Not _Somente_Busca Then Buscar.Focus()
    End Sub
#End Region

#Region "Métodos gerais"
    ''' <summary>
    ''' Hides the opening spinner and releases the Abrindo_Selecao guard; Callback runs when the
    ''' hide animation ends.
    ''' </summary>
    Public Sub Ocultar_Espera_Circular_Abrir_Tela_Edicao(Callback As Animacoes.Opacidade_CallBack)
        ' If the spinner was never created, this returns before clearing Abrindo_Selecao.
        If _Espera_Circular_Abrir_Tela_Edicao Is Nothing Then Exit Sub

        Abrindo_Selecao = False

        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Abrir_Tela_Edicao, 300, 0, True, Callback, False, Nothing)
    End Sub

    ''' <summary>
    ''' Animates the edit screen over Tela_Raiz and disables Tela_Em_Si, then hides the spinner and
    ''' focuses the first field of the edit screen.
    ''' </summary>
    Public Sub Exibe_Tela_Edicao()
        Modulo_Animacoes.Exibir_Tela(Tela_Edicao, Tela_Raiz, Tela_Em_Si, True, 100, 0, True, Sub()
                                                                                                  Call Ocultar_Espera_Circular_Abrir_Tela_Edicao(Nothing)
                                                                                                  Call Tela_Edicao.Setar_Foco(0, False)
                                                                                              End Sub, Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the edit screen for a new record: the spinner animation runs first and calls
    ''' Tela_Edicao.Novo in its callback, and Abrindo_Selecao stays set until the spinner is hidden.
    ''' </summary>
    Private Sub B_Novo_Busca_Click() Handles B_Novo_Busca.Click
        If Abrindo_Selecao Then Exit Sub
        Abrindo_Selecao = True

        ' Reading Tela_Edicao here builds and configures the edit screen on first use.
        Tela_Edicao.IsEnabled = True

        Call Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Abrir_Tela_Edicao,
                                          Tela_Principal, Nothing,
                                          False, 150,
                                          0,
                                          True,
                                          Sub()
                                              Call Tela_Edicao.Novo(False, 0, False)
                                          End Sub,
                                          Nothing, True, Nothing)
    End Sub

    ''' <summary>
    ''' Only a double-click on an actual list item counts, not one on empty space or the scroll bar.
    ''' </summary>
    Private Sub ListBox_Busca_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListBox_Busca.MouseDoubleClick
        If Verifica_Se_Clicou_ListBoxItem(e) Then
            If _Somente_Busca Then
                B_Selecionar_Buscar_Click()
            Else
                Call B_Editar_Busca_Click()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the single selected row in the edit screen. The guards make the method safe to call
    ''' from Enter and double-click too, since they repeat the Edit button's state.
    ''' </summary>
    Public Sub B_Editar_Busca_Click() Handles B_Editar_Busca.Click
        If Not B_Editar_Busca.IsEnabled Then Exit Sub
        If B_Editar_Busca.Visibility <> Visibility.Visible Then Exit Sub
        If Abrindo_Selecao Then Exit Sub
        ' With no selection nothing happens; with more than one selected row a dialog asks for a
        ' single item.
        If ListBox_Busca.SelectedItems.Count = 0 Then Exit Sub

        If ListBox_Busca.SelectedItems.Count > 1 Then
            Call Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Selecione apenas um item para editar", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, B_Editar_Busca, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Abrindo_Selecao = True

        'Busca pela PK, os ID de pesquisa e de campo relevante.
        Dim Propriedade_PK = Controlador.Busca_PK()

        ' Each failure path clears Abrindo_Selecao before throwing or returning, so the screen
        ' does not stay locked.
        If Propriedade_PK Is Nothing Then
            Abrindo_Selecao = False

            Throw New Exception("Nenhuma PK localizada")
        End If

        ' The key property is looked up by name on the row's runtime type, so Entidade_Pesquisa
        ' must expose a property with the same name as the entity's primary key.
        Dim Propriedade_ID = ListBox_Busca.SelectedItem.GetType.GetProperty(Propriedade_PK.Name)

        If Propriedade_ID Is Nothing Then
            Abrindo_Selecao = False

            Throw New Exception("O campo de pesquisa nao existe na classe da pesquisa")
        End If

        Dim ID_Entidade = Propriedade_ID.GetValue(ListBox_Busca.SelectedItem, Nothing)

        ' A row whose key value is Nothing is ignored without any message.
        If ID_Entidade Is Nothing Then
            Abrindo_Selecao = False

            Exit Sub
        End If

        Tela_Edicao.IsEnabled = True

        'Guarda o último item alterado para exibir na lista de recentes.
        If Not Controlador_Recentes Is Nothing AndAlso Not _Recentes_Salva_Busca Then
            ' Reads the display value for the recent-access entry from the property named by
            ' _Nome_Campo_Relevante.
            Dim Propriedade_Campo_Relevante = GetType(Entidade_Pesquisa).GetProperty(_Nome_Campo_Relevante)
            Dim Valor_Relevante = Propriedade_Campo_Relevante.GetValue(ListBox_Busca.SelectedItem, Nothing)

            Dim ID_Busca = GetType(Entidade_Pesquisa).GetProperty(Propriedade_PK.Name)

            If Not ID_Busca Is Nothing Then
                Dim ID_ValorBusca = ID_Busca.GetValue(ListBox_Busca.SelectedItem, Nothing)

                ' The recent access is written on a pool thread and not awaited, so opening the
                ' edit screen does not wait for the write; CLng requires a numeric key.
                Task.Run(Sub()
                             Call _Controlador_Recentes.Grava_Acesso(CLng(ID_ValorBusca), CStr(Valor_Relevante))
                         End Sub)
            End If
        End If

        'Abre a tela de edicao do item clicado.
        Tempo_Total = Date.Now

        ' The spinner animation calls Tela_Edicao.Editar with the key value in its callback.
        Call Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Abrir_Tela_Edicao,
                                          Tela_Principal, Nothing,
                                          False, 150,
                                          0,
                                          True,
                                          Sub()
                                              Call Tela_Edicao.Editar(ID_Entidade, True, 0, True)
                                          End Sub,
                                          Nothing, True, Nothing)
    End Sub

    Private Sub B_Cancelar_Buscar_Click() Handles B_Cancelar_Buscar.Click
        Call Remove_Janela(False, Nothing)
    End Sub

    ''' <summary>
    ''' While an overlay such as the edit screen has disabled Tela_Em_Si, a close request is
    ''' forwarded to the header of the first UserControl found under Tela_Raiz and marked handled,
    ''' so the overlay closes instead of this screen.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar
        If e.Handled Then Exit Sub

        If Not Tela_Em_Si.IsEnabled Then

            Dim UC = Arvore_Visual.Localiza_Visual_Child(Of UserControl)(Tela_Raiz, True)
            If UC Is Nothing Then Exit Sub

            Dim CABECALHO = Arvore_Visual.Localiza_Visual_Child(Of JaltaRioControls.JaltaRioCabecalho)(UC, True)
            If CABECALHO Is Nothing Then Exit Sub

            ' The same event arguments are raised on the found header; marking them handled stops
            ' any further handling of this close here.
            CABECALHO.RaiseEvent(e)
            e.Handled = True
        End If
    End Sub

    Public Sub Setar_Foco_Buscar()
        Buscar.Focus()
    End Sub

#End Region

#Region "Controles de Tela"
    ''' <summary>
    ''' Hides the edit screen, returns focus to Buscar and, for a first visit with an empty list,
    ''' moves focus into the simple filter control.
    ''' </summary>
    Public Sub Remove_Tela()
        Modulo_Animacoes.Ocultar_Tela(Tela_Edicao,
                                      300, 0, True,
                                      (Sub()
                                           Buscar.Focus()

                                           'Foca em um controle, caso o usuário esteja vendo a tela pela primeira vez.
                                           Dim Conta_Existe As Integer = If(Focar_UC_Filtro_Simples AndAlso ListBox_Busca.Items.Count = 0, 1, 0)

                                           ' The integers are combined with a bitwise And, and a
                                           ' nonzero result counts as True: 1 And 1 = 1 moves
                                           ' focus, while an empty flag or a missing control gives
                                           ' 0 and does not.
                                           If Conta_Existe And If(_UserControl_Filtro_Simples IsNot Nothing, 1, 0) Then
                                               Call _UserControl_Filtro_Simples.MoveFocus(New TraversalRequest(FocusNavigationDirection.[Next]))
                                           End If
                                       End Sub),
                                      False, Nothing)
    End Sub
#End Region

#Region "Combos e Estilos"
    ''' <summary>
    ''' Loads a XAML ResourceDictionary from a relative pack URI and returns the entry under the key
    ''' item, or Nothing when the dictionary has no such key.
    ''' </summary>
    Private Function Dicionario_Recursos(url As String, item As String) As Object
        Dim res As ResourceDictionary
        Dim uri As New Uri(url, UriKind.Relative)

        ' LoadComponent throws if the URI does not name a compiled resource, so a missing
        ' dictionary file raises an error instead of returning Nothing.
        res = DirectCast(Application.LoadComponent(uri), ResourceDictionary)

        Dim la As New Object
        la = res.Item(item)

        Return la
    End Function

    ''' <summary>
    ''' Applies the template at Indice to the result list, optionally saves it as the last used
    ''' layout, and keeps the template selector in step.
    ''' </summary>
    Public Sub Troca_Template(Indice As Integer, Optional Salvar As Boolean = False)
        If Lista_Templates.Count <= 0 Then Exit Sub

        ' Out-of-range positions are clamped rather than rejected: with 3 templates, -1 becomes 0
        ' and 5 becomes 2. An empty list returns before this point.
        If Indice < 0 Then Indice = 0
        If Indice > Lista_Templates.Count - 1 Then Indice = Lista_Templates.Count - 1

        'Verifica a lista de templates centralizada.
        Dim objeto_res As Object = Dicionario_Recursos("/S9_Recursos;component/Buscas_Templates.xaml", Lista_Templates(Indice).Nome_Template)

        'Verifica se algum template oficial já possui este nome, caso não tenha é buscado nas templates da tela.
        If objeto_res Is Nothing Then objeto_res = Dicionario_Recursos("/S9_Recursos;component/Buscas_Templates/" & Lista_Templates(Indice).Nome_Template & ".xaml", Lista_Templates(Indice).Nome_Template)

        ' A resource that is not a DataTemplate is ignored, and the current item template is kept.
        If Not objeto_res Is Nothing AndAlso TypeOf objeto_res Is DataTemplate Then
            ListBox_Busca.ItemTemplate = objeto_res
        End If

        If Not _Controlador_Filtros Is Nothing Then
            If Salvar Then
                ' The choice is saved only when Salvar is True and the system is not running over
                ' the internet.
                If Not Ambiente.Sistema.Instancia.Rodando_Via_Internet Then
                    _Controlador_Filtros.ULTIMO_LAYOUT_UTILIZADO = Lista_Templates(Indice).Nome_Template
                    _Controlador_Filtros.Gravar_Lista()
                End If
            End If
        End If

        RaiseEvent Alterou_Template(Me, Lista_Templates(Indice).Nome_Template)

        ' If this changes the selector's selection, its SelectionChanged handler calls
        ' Troca_Template again with Salvar True. For example, Troca_Template(2) with position 0
        ' selected applies template 2 twice, the second time saving it; selecting the same item
        ' again raises no further change.
        Templates.SelectedItem = Lista_Templates(Indice)
    End Sub

    ''' <summary>
    ''' A user pick in the selector always saves; SelectedIndex -1 is clamped to 0 by
    ''' Troca_Template.
    ''' </summary>
    Private Sub ListBox_Estilos_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles Templates.SelectionChanged
        Troca_Template(Templates.SelectedIndex, True)
    End Sub

#End Region

#Region "ListBox"
    Private Sub ListBox_Busca_SelectionChanged(d As DependencyObject, e As Controls.SelectionChangedEventArgs) Handles ListBox_Busca.SelectionChanged
        ' Edit is enabled while at least one row is selected; B_Editar_Busca_Click itself rejects
        ' more than one.
        B_Editar_Busca.IsEnabled = ListBox_Busca.SelectedItems.Count > 0

        'Evento gerado para ser capturado por nos pelo componente de conteúdo adicional que necessita
        'realizar atualizações quando a listbox for atualizada
        For Each Painel In {_UserControl_Adicional, _UserControl_Conteudo_Adicional}
            ' The same selection event is re-raised on each additional panel so they can refresh
            ' from the new selection.
            If Painel IsNot Nothing Then Painel.RaiseEvent(e)
        Next
    End Sub

    ''' <summary>
    ''' Reopens a recently accessed record: in selection mode it tries to return it as the result,
    ''' and in edit mode it records the access and opens the edit screen.
    ''' </summary>
    Private Sub ListBox_Recentes_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ListBox_Recentes.MouseDoubleClick
        If Abrindo_Selecao Then Exit Sub
        If Not Verifica_Se_Clicou_ListBoxItem(e) Then Exit Sub

        Dim Item As Ultimos_Acessos = ListBox_Recentes.SelectedItem
        If Item Is Nothing Then Exit Sub

        'Executa a pesquisa, pegando o conteudo correspondente.
        Abrindo_Selecao = True
        ' In save-search mode, the recent item's text becomes the search text and a search runs;
        ' Abrindo_Selecao only covers this call.
        If _Recentes_Salva_Busca Then
            Buscar.Text = Item.Codigo_String
            Call Pesquisar(Item.Codigo_String, False, False, True)
        End If
        Abrindo_Selecao = False


        'Responde ao evento de abrir conteúdo de uma busca recente.
        If Me._Somente_Busca Then

            ' A positive Codigo_Inteiro is treated as the Ordem of the record; a zero or negative
            ' code falls back to the current result list.
            If Item.Codigo_Inteiro > 0 Then
                'Se estiver em modo de seleção, lança um evento de pesquisa concluída para o usuário achar a pesquisa.
                Call _Controlador.Pesquisar("")

                ' A separate context is opened for this one lookup and disposed after
                ' FirstOrDefault.
                Dim Conexao As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Dim Filtro As IQueryable = _Controlador.Monta_Query_Pro(Conexao)

                ' Builds Where(Entidade => Entidade.Ordem = code) at run time, because
                ' Entidade_Pesquisa is generic; it requires a property named Ordem.
                Dim Parametro As Expressions.ParameterExpression = Expressions.Expression.Parameter(GetType(Entidade_Pesquisa), "Entidade")
                Dim Propriedade_Ordem As Reflection.PropertyInfo = GetType(Entidade_Pesquisa).GetProperty("Ordem")
                Dim Acesso_Ordem As Expressions.MemberExpression = Expressions.Expression.MakeMemberAccess(Parametro, Propriedade_Ordem)
                Dim Tipo_Ordem As Type = Propriedade_Ordem.PropertyType
                ' Convert.ChangeType matches the code to Ordem's type, so Codigo_Inteiro 42
                ' against an Integer Ordem yields Entidade.Ordem = 42 and not a Long comparison.
                Dim Valor_Ordem As Expressions.Expression = Expressions.Expression.Constant(Convert.ChangeType(Item.Codigo_Inteiro, Tipo_Ordem))
                Dim Comparacao As Expressions.Expression = Expressions.Expression.Equal(Acesso_Ordem, Valor_Ordem)
                Dim Condicao As Expressions.LambdaExpression = Expressions.Expression.Lambda(Of Func(Of Entidade_Pesquisa, Boolean))(Comparacao, {Parametro})
                Dim Chamada_Where As Expressions.Expression = Expressions.Expression.Call(GetType(Queryable), "Where", {Filtro.ElementType}, {Filtro.Expression, Condicao})
                Filtro = Filtro.Provider.CreateQuery(Chamada_Where)

                ' The DirectCast requires the controller's query to yield Entidade_Pesquisa rows;
                ' if no row matches, the popup stays open.
                Dim Entidade_Ordem As Entidade_Pesquisa = DirectCast(Filtro, IQueryable(Of Entidade_Pesquisa)).FirstOrDefault()
                Conexao.Dispose()

                If Not Entidade_Ordem Is Nothing Then

                    'Finaliza a busca pelo usuário abrir o ultimo acesso.
                    Remove_Janela(True, {Entidade_Ordem}.Cast(Of Entidade_Pesquisa).ToList)

                End If
            Else
                ' Without a usable code, the selection ends only when the current list holds
                ' exactly one row.
                If _Controlador.Lista.Count = 1 Then
                    'Finaliza a busca pelo usuário abrir o ultimo acesso.
                    Remove_Janela(True, _Controlador.Lista.Cast(Of Entidade_Pesquisa).ToList)
                End If
            End If

        Else
            If Not Controlador_Recentes Is Nothing AndAlso Not _Recentes_Salva_Busca Then
                ' Codigo_Inteiro is passed as the numeric key and Codigo_String as the text, in
                ' the same order B_Editar_Busca_Click uses.
                Dim Info_PropriedadeRelevante = GetType(Ultimos_Acessos).GetProperty("Codigo_Inteiro")
                Dim Info_PropriedadeID = GetType(Ultimos_Acessos).GetProperty("Codigo_String")

                If Info_PropriedadeRelevante Is Nothing Or Info_PropriedadeID Is Nothing Then Exit Sub

                Dim Valor_Relevante = Info_PropriedadeRelevante.GetValue(ListBox_Recentes.SelectedItem, Nothing)
                Dim ID_Busca = Info_PropriedadeID.GetValue(ListBox_Recentes.SelectedItem, Nothing)

                ' This write is synchronous, unlike the one in B_Editar_Busca_Click.
                _Controlador_Recentes.Grava_Acesso(CLng(Valor_Relevante), CStr(ID_Busca))
            End If

            'Abre a tela de edicao do item clicado.
            Abrindo_Selecao = True
            ' Builds the edit screen if needed; the spinner callback then opens the record by
            ' Codigo_Inteiro, and Abrindo_Selecao stays set until the spinner is hidden.
            Tela_Edicao.IsEnabled = True

            Call Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Abrir_Tela_Edicao,
                                          Tela_Principal, Nothing,
                                          False, 150,
                                          0,
                                          True,
                                          Sub()
                                              Call Tela_Edicao.Editar(Item.Codigo_Inteiro, True, 0, True)
                                          End Sub,
                                          Nothing, True, Nothing)
        End If
    End Sub


#End Region

#Region "Protótipos das Funções de pesquisa"
    ''' <summary>
    ''' Searches the current text from the first argument, with no page-change flags set.
    ''' </summary>
    Public Sub Buscar_Clicou_Lupa() Handles Buscar.Clicou_Lupa
        Call Pesquisar(Buscar.Text, False, False, False)
    End Sub
#End Region

#Region "Eventos da Listbox de resultado da busca"
    ''' <summary>
    ''' Overlays the search grid with the busy spinner; Ocultar_Espera_Circular_Grid_Busca removes
    ''' it, and Conclui_Pesquisar calls that with its focus and error callback.
    ''' </summary>
    Public Sub Exibir_Espera_Circular_Grid_Busca()
        Call Modulo_Animacoes.Exibir_Tela(_Espera_Busca_Interna,
                                          Grid_Busca, Nothing,
                                          False, 150,
                                          0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Public Sub Ocultar_Espera_Circular_Grid_Busca(Optional Callback_Ocultar As Animacoes.Opacidade_CallBack = Nothing)
        Call Modulo_Animacoes.Ocultar_Tela(_Espera_Busca_Interna, 150, 0, True, Callback_Ocultar, False, Nothing)
    End Sub

    ''' <summary>
    ''' Overlays the search grid with the no-records panel; Conclui_Pesquisar and Pesquisar_Recentes
    ''' show it.
    ''' </summary>
    Public Sub Exibir_Tela_Sem_Registro()
        Call Modulo_Animacoes.Exibir_Tela(_Tela_Sem_Registro,
                                          Grid_Busca, Nothing,
                                          False, 150,
                                          0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Public Sub Ocultar_Tela_Sem_Registro()
        Call Modulo_Animacoes.Ocultar_Tela(_Tela_Sem_Registro, 150, 0, True, Nothing, False, Nothing)
    End Sub

    ''' <summary>
    ''' Applies a finished search: it shows any error, sets focus, updates paging and the warnings,
    ''' and releases _Executando.
    ''' </summary>
    Public Sub Conclui_Pesquisar(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida
        ' Marking the arguments handled tells the controller the screen took care of the result.
        e.Handled = True

        'Tratamento de Erro
        Dim EX As Exception = e.Exception

        ' The error dialog and focus changes wait until the spinner is hidden, while the paging
        ' updates below run at once.
        Ocultar_Espera_Circular_Grid_Busca(Sub()
                                               If Not EX Is Nothing Then
                                                   ' Every nested message is added: an outer error A
                                                   ' with inner B produces the header, a blank line,
                                                   ' then A and B on separate lines.
                                                   Dim Mensagem = "Erro ao concluir pesquisa." & vbCrLf
                                                   Do
                                                       Mensagem &= vbCrLf & EX.Message
                                                       EX = EX.InnerException
                                                   Loop While Not EX Is Nothing

                                                   Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Grande, Nothing, Buscar, Nothing, "", TextAlignment.Center, False, True, False)

                                               ElseIf _Focar_Buscar = False Then

                                                   'Traz o foco para o primeiro item da busca selecionada.
                                                   ListBox_Busca.Seta_Foco_Item(Buscar, 0)
                                                   RaiseEvent Depois_Pesquisa_Concluida_Foco()
                                               Else
                                                   Buscar.Focus()
                                                   _Focar_Buscar = False
                                               End If
                                           End Sub)

        ' A search with results enables Select; a search without results shows the no-records
        ' overlay and disables Select, so Enter and double-click cannot select.
        If _Controlador.Lista_Tem_Registros Then
            TextBlock_Num_Pagina.Text = "Página " & _Controlador.Pagina_Atual

            B_Selecionar_Buscar.IsEnabled = True
            ' Next is enabled unless the controller reports the last page, and Back only after
            ' page 1; page 1 of several therefore shows the arrows with only Next enabled.
            Button_Avanca_Pagina.IsEnabled = Not _Controlador.Ultima_Pagina
            Button_Volta_Pagina.IsEnabled = _Controlador.Pagina_Atual > 1

            'Exibe as setas de Direita e Esquerda caso possua os botões de páginação ativos.
            If _Controlador.Pagina_Atual > 0 AndAlso (Button_Volta_Pagina.IsEnabled Or Button_Avanca_Pagina.IsEnabled) Then
                Call Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Pagina, Visibility.Visible, Nothing)
            Else
                Call Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Pagina, Visibility.Collapsed, Nothing)
            End If
        Else
            Call Exibir_Tela_Sem_Registro()
            B_Selecionar_Buscar.IsEnabled = False

            'Não possui resultados logo não existe paginação.
            Call Modulo_Visibilidade.SetVisibilidade_Atual(Stack_Pagina, Visibility.Collapsed, Nothing)
        End If

        ' Reaching page 3 or beyond shows the many-results hint; earlier pages hide it.
        If _Controlador.Pagina_Atual >= 3 Then
            'Base grande, exibe o aviso de filtro.
            Modulo_Visibilidade.SetVisibilidade_Atual(Muitos_Resultados, Visibility.Visible, Nothing)
        Else
            'Base pequena, retira o aviso.
            Modulo_Visibilidade.SetVisibilidade_Atual(Muitos_Resultados, Visibility.Collapsed, Nothing)
        End If

        _Executando = False
    End Sub

    ''' <summary>
    ''' Asks for the next page with empty text, passing True as the second argument; the Back button
    ''' passes True as the third instead.
    ''' </summary>
    Private Sub Botao_Avanca_Pagina_Click() Handles Button_Avanca_Pagina.Click
        Call Pesquisar("", True, False, False)
    End Sub

    Private Sub Botao_Volta_Pagina_Click() Handles Button_Volta_Pagina.Click
        Call Pesquisar("", False, True, False)
    End Sub

    ''' <summary>
    ''' Loads the recent list on a pool thread, then updates the screen on the UI thread through the
    ''' Dispatcher.
    ''' </summary>
    Private Async Sub Pesquisar_Recentes()
        Await Task.Run(Sub()
                           _Controlador_Recentes.Pesquisar()
                           Dispatcher.BeginInvoke(Sub()
                                                      'Exibe a lista de recentes somente caso a lista possua itens.
                                                      If Not _Controlador_Recentes Is Nothing Then
                                                          ' The recent list replaces the results only while
                                                          ' Buscar shows the not-found text; an empty recent
                                                          ' list shows the no-records overlay instead.
                                                          If Buscar.Text = _Texto_Nao_Localizado And _Controlador_Recentes.Lista.Count > 0 Then
                                                              Call Exibir_Tela(ListBox_Recentes, ListBox_Busca)

                                                          ElseIf Buscar.Text = _Texto_Nao_Localizado And _Controlador_Recentes.Lista.Count <= 0 Then
                                                              Call Exibir_Tela_Sem_Registro()
                                                              Call Ocultar_Tela(ListBox_Recentes)
                                                          End If
                                                      End If
                                                  End Sub)
                       End Sub)
    End Sub
#End Region

#Region "OS.Edição"
    ''' <summary>
    ''' Raises Produtos_Similares_Click when a mouse button is released over the Border named
    ''' Border_Produtos_Similar inside the list's item templates.
    ''' </summary>
    Private Sub ListBox_Busca_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ListBox_Busca.PreviewMouseUp
        ' The type check is exact, so a subclass of Border or a click on the border's child
        ' content does not match.
        If e.OriginalSource.GetType <> GetType(System.Windows.Controls.Border) Then Exit Sub
        Dim Conteudo As System.Windows.Controls.Border = CType(e.OriginalSource, System.Windows.Controls.Border)

        If Conteudo.Name = "Border_Produtos_Similar" Then
            RaiseEvent Produtos_Similares_Click()
        End If
    End Sub

    Private Sub _Controlador_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Controlador.PropertyChanged
    End Sub

#End Region

End Class
