' An abstract, generic WPF list screen that pairs two Xceed data grids: one holds search results
' and the other holds a "my list" that the user builds up from them. List contents and the two
' selection lists live in a Classe_Minha_Lista controller, which is created in the constructor and
' set as the screen's DataContext. Grid selection changes are copied into that controller, and the
' buttons, keyboard shortcuts and confirmation dialogs call its add and remove methods. A
' storyboard slides the my-list panel in and out, and _Menu_Aberto tracks which state it is in.
' Derived screens supply the search, action, cancel, help and configure behaviour through five
' abstract hooks.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Xceed.Wpf.DataGrid
Imports JaltaRioControls
Imports System.Windows.Media.Animation
Imports System.Windows
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

''' <summary>
''' Entidade must have a parameterless constructor and raise change notifications.
''' Classe_Controlador_Busca is the search data class handed to the controller. The grid rows are
''' treated as Entidade_Edicao, both when selections are copied and in the total and key functions.
''' </summary>
Public MustInherit Class Tela_Minha_Lista(Of Entidade As {BindableBase, INotifyPropertyChanged, New},
                                             Entidade_Edicao, Classe_Controlador_Busca As S9Classe_Dados(Of Entidade))
    Inherits MyListScreen
    Implements INotifyPropertyChanged

#Region " Objetos "

    ''' <summary>
    ''' Set once in the constructor. It identifies this screen to the help opener (F1) and to
    ''' Grava_Log.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
    ''' <summary>
    ''' Exibir_Espera_Circular replaces this with a new instance, and Ocultar_Espera_Circular hides
    ''' it and sets it to Nothing, so each hide should follow a show.
    ''' </summary>
    Private _Espera_Circular As Espera_Circular = New Espera_Circular

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

#End Region

#Region " Objetos Graficos "

#Region " Botoes "

    'INETRFACE SUBS
    Public MustOverride Sub Clicou_Menu_Configurar()
    ''' <summary>
    ''' Raised by a mouse-up on B_Ajuda. The F1 key does not come through here; it opens help
    ''' directly for Tela_Enum.
    ''' </summary>
    Public MustOverride Sub Clicou_Help_Tela()
    ''' <summary>
    ''' Raised only by B_Cancelar. The Escape key calls Fechar(False) instead.
    ''' </summary>
    Public MustOverride Sub Clicou_Cancelar()
    ''' <summary>
    ''' Reached from B_Nova_Busca, from the my-list new-search button (after the panel is hidden),
    ''' and from F11.
    ''' </summary>
    Public MustOverride Sub Clicou_Buscar()
    ''' <summary>
    ''' Reached from B_Receber, from the my-list confirm button and from F2. Each of these goes
    ''' through B_Receber_Click, so an override of that method applies to all three.
    ''' </summary>
    Public MustOverride Sub Clicou_Executar_Acao()

#End Region

#Region " Propriedades - Menu/barra Superior "

    ''' <summary>
    ''' The shown title depends on the controller's state. For example, "Confirmar" is read as
    ''' "Confirmar Lista" once Minha_Lista holds at least one item. Nothing in the list itself
    ''' raises the notification, so code that changes the list must call
    ''' Envia_Propriedade_Alterada("Titulo_Acao"), as B_Adicionar_Click and
    ''' Mostra_Esconde_Minha_Lista do.
    ''' </summary>
    Public Property Titulo_Acao As String
        Get
            ' Guards reads made before _Controlador is assigned, for example by a binding reacting
            ' to an earlier notification.
            If Me.Controlador Is Nothing Then Return _Titulo_Acao
            If Me.Controlador.Minha_Lista.Count > 0 Then
                Return _Titulo_Acao & " Lista"
            End If
            Return _Titulo_Acao
        End Get
        Protected Set(ByVal value As String)
            _Titulo_Acao = value
            Me.Envia_Propriedade_Alterada("Titulo_Acao")
        End Set
    End Property
    Private _Titulo_Acao As String
    Public Property Titulo_Cancelar As String
        Get
            Return _Titulo_Cancelar
        End Get
        Set(value As String)
            _Titulo_Cancelar = value
            Me.Envia_Propriedade_Alterada("Titulo_Cancelar")
        End Set
    End Property
    Private _Titulo_Cancelar As String

    Public Property Mostra_Icone_Corporate As Boolean
        Get
            Return _Mostra_Icone_Corporate
        End Get
        Set(ByVal value As Boolean)
            _Mostra_Icone_Corporate = value
            Me.Envia_Propriedade_Alterada("Mostra_Icone_Corporate")
        End Set
    End Property
    Private _Mostra_Icone_Corporate As Boolean
    ''' <summary>
    ''' This value comes from UC_Filtro_Busca and has no setter that raises a notification, so the
    ''' constructor raises it explicitly after assigning the filter.
    ''' </summary>
    Public ReadOnly Property Visibilidade_Usercontrol_Filtro As Visibility
        Get
            If Me.UC_Filtro_Busca Is Nothing Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Visible
            End If
        End Get
    End Property


#End Region

#Region " Propriedades - Minha Lista "

    Public Property Mostrar_Minha_Lista As Boolean
        Get
            Return _Mostrar_Minha_Lista
        End Get
        Set(value As Boolean)
            _Mostrar_Minha_Lista = value
            Me.Envia_Propriedade_Alterada("Mostrar_Minha_Lista")
        End Set
    End Property
    Private _Mostrar_Minha_Lista As Boolean

#End Region

#Region " Propriedades - Comuns "

#Region " Controlador Tela - Filtro/Grid/ "

    ''' <summary>
    ''' Created once in the constructor. It owns Minha_Lista, both selection lists and the add and
    ''' remove operations used by the handlers below.
    ''' </summary>
    Protected WithEvents _Controlador As Classe_Minha_Lista(Of Entidade, Entidade_Edicao, Classe_Controlador_Busca)
    Public ReadOnly Property Controlador As Classe_Minha_Lista(Of Entidade, Entidade_Edicao, Classe_Controlador_Busca)
        Get
            Return Me._Controlador
        End Get
    End Property
#End Region

#Region " UserControls Externos "

    ''' <summary>
    ''' A read-only auto property; the constructor writes its backing field _UC_Filtro_Busca
    ''' directly.
    ''' </summary>
    Public ReadOnly Property UC_Filtro_Busca As UserControl
    Public Property Titulo_Tela As String
        Get
            ' In VB a Nothing string compares equal to "", so both an unset and an empty title
            ' fall back to "Contas - Lista". The fallback is stored without raising a
            ' notification.
            If _Titulo_Tela = "" Then _Titulo_Tela = "Contas - Lista"
            Return _Titulo_Tela
        End Get
        Protected Set(ByVal value As String)
            _Titulo_Tela = value
            Me.Envia_Propriedade_Alterada("Titulo_Tela")
        End Set
    End Property
    Private _Titulo_Tela As String
#End Region

#Region " Barra Superior "

    Public Property Disponibilidade_Botao_Acao_Principal As Boolean
        Get
            Return _Disponibilidade_Botao_Acao_Principal
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Botao_Acao_Principal = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Botao_Acao_Principal")
        End Set
    End Property
    ''' <summary>
    ''' Both action-button flags start True and are set True again in the constructor. The help,
    ''' menu, search and cancel flags below start False until a derived screen enables them.
    ''' </summary>
    Private _Disponibilidade_Botao_Acao_Principal As Boolean = True
    Public Property Disponibilidade_Botao_Acao_Minha_Lista As Boolean
        Get
            Return _Disponibilidade_Botao_Acao_Minha_Lista
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Botao_Acao_Minha_Lista = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Botao_Acao_Minha_Lista")
        End Set
    End Property
    Private _Disponibilidade_Botao_Acao_Minha_Lista As Boolean = True
    Public Property Disponibilidade_Help_Tela As Boolean
        Get
            Return _Disponibilidade_Help_Tela
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Help_Tela = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Help_Tela")
        End Set
    End Property
    Private _Disponibilidade_Help_Tela As Boolean
    Public Property Disponibilidade_Menu_Opcoes As Boolean
        Get
            Return _Disponibilidade_Menu_Opcoes
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Menu_Opcoes = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Menu_Opcoes")
        End Set
    End Property
    Private _Disponibilidade_Menu_Opcoes As Boolean
#End Region

#Region " Rodape "

    Public Property Disponibilidade_Botao_Buscar As Boolean
        Get
            Return _Disponibilidade_Botao_Buscar
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Botao_Buscar = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Botao_Buscar")
        End Set
    End Property
    Private _Disponibilidade_Botao_Buscar As Boolean
    Public Property Disponibilidade_Botao_Cancelar As Boolean
        Get
            Return _Disponibilidade_Botao_Cancelar
        End Get
        Set(ByVal value As Boolean)
            _Disponibilidade_Botao_Cancelar = value
            Me.Envia_Propriedade_Alterada("Disponibilidade_Botao_Cancelar")
        End Set
    End Property
    Private _Disponibilidade_Botao_Cancelar As Boolean

#End Region

#End Region

#End Region

#Region " Construtor "
    Private _Tela_Raiz_Pai As Grid
    Private _Tela_Em_Si_Pai As Grid
    Protected WithEvents _UC_Lateral As UserControl
    Protected WithEvents _UC_Lateral_Minha_Lista As UserControl
    ''' <summary>
    ''' Changed only inside Mostra_Esconde_Minha_Lista, so it stays in step with the storyboard last
    ''' started. F2 and the hide-only calls depend on it.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False

    Public ReadOnly Property Menu_Aberto As Boolean
        Get
            Return _Menu_Aberto
        End Get
    End Property

    ''' <summary>
    ''' InitializeComponent must run first because every later step touches named XAML elements. An
    ''' empty Titulo_Acao becomes "Confirmar". When a filter control is given, it replaces the
    ''' Faixa_Simples strip. Each optional side control is added to its host panel only if it was
    ''' supplied. Funcao_Valor_Somatoria, Funcao_PK and Funcao_Valor_Bruto_Somatoria are passed
    ''' straight to the controller.
    ''' </summary>
    Public Sub New(ByVal Tela_Enum As enumerador.Tela_Origem_Logs, ByVal Controlador_Busca As Classe_Controlador_Busca, ByVal Titulo_Tela As String, ByVal Titulo_Acao As String, ByVal Nome_Estilo_Grid As String, Funcao_Valor_Somatoria As Func(Of Entidade_Edicao, Decimal), Optional ByVal Funcao_PK As Func(Of Entidade_Edicao, Object) = Nothing, Optional ByVal Filtro_Busca As UserControl = Nothing, Optional ByVal UserControl_Lateral As UserControl = Nothing, Optional ByVal UserControl_Lateral_Minha_Lista As UserControl = Nothing, Optional ByVal UserControl_Pequeno_Sobre_Botoes As UserControl = Nothing, Optional ByVal Titulo_Cancelar As String = "Cancelar", Optional Funcao_Valor_Bruto_Somatoria As Func(Of Entidade_Edicao, Decimal) = Nothing)
        Me.InitializeComponent()

        Me._Controlador = New Classe_Minha_Lista(Of Entidade, Entidade_Edicao, Classe_Controlador_Busca)(Controlador_Busca, Funcao_Valor_Somatoria, Funcao_PK, Funcao_Valor_Bruto_Somatoria)

        Me._Tela_Enum = Tela_Enum

        '-----------VALORES PADRONS
        Me.Titulo_Acao = If(Titulo_Acao <> "", Titulo_Acao, "Confirmar")
        Me.Titulo_Cancelar = Titulo_Cancelar
        Me.Titulo_Tela = Titulo_Tela
        Me.Disponibilidade_Botao_Acao_Minha_Lista = True
        Me.Disponibilidade_Botao_Acao_Principal = True
        Me._UC_Filtro_Busca = Filtro_Busca
        If Filtro_Busca IsNot Nothing Then
            Me.Faixa_Simples.Visibility = Visibility.Collapsed
            Me.Grid_Host_Filtro_Busca.Children.Add(Filtro_Busca)
        End If

        '-----------------------
        Me.DataContext = Me.Controlador
        If UserControl_Lateral IsNot Nothing Then
            Me.UserControl_Lateral.Children.Add(UserControl_Lateral)
            Me._UC_Lateral = UserControl_Lateral

        End If
        If UserControl_Lateral_Minha_Lista IsNot Nothing Then
            Me.UserControl_Lateral_Minha_Lista.Children.Add(UserControl_Lateral_Minha_Lista)
            Me._UC_Lateral_Minha_Lista = UserControl_Lateral_Minha_Lista
        End If

        If UserControl_Pequeno_Sobre_Botoes IsNot Nothing Then
            Me.UserControl_Pequeno_Sobre_Botoes.Children.Add(UserControl_Pequeno_Sobre_Botoes)
        End If


        '-----------------------------MONTAGEM GRID FILTRADO
        Dim dicionario As ResourceDictionary
        Dim allitens As IEnumerable
        ' The dictionary is loaded from the S9_Recursos assembly at
        ' Minha_Lista/<Nome_Estilo_Grid>.xaml. Only its DataGridColumn values are kept, and they
        ' are added in DisplayIndex order. Entries of any other type are ignored.
        dicionario = Application.LoadComponent(New Uri("/S9_Recursos;component/Minha_Lista/" & Nome_Estilo_Grid & ".xaml", UriKind.Relative))
        allitens = dicionario.Values.Cast(Of Object)().Where(Function(Item) TypeOf Item Is DataGridColumn)
        For Each item As Object In (From C In allitens.Cast(Of DataGridColumn)() Order By C.DisplayIndex).ToList
            Me.DataGrid_Lista_Filtrada.Columns.Add(item)
        Next
        '-----------------------------MONTAGEM GRID Minha Lista
        dicionario = Application.LoadComponent(New Uri("/S9_Recursos;component/Minha_Lista/" & Nome_Estilo_Grid & ".xaml", UriKind.Relative))
        allitens = dicionario.Values.Cast(Of Object)().Where(Function(Item) TypeOf Item Is DataGridColumn)
        For Each item As Object In (From C In allitens.Cast(Of DataGridColumn)() Order By C.DisplayIndex).ToList
            Me.DataGrid_Minha_Lista.Columns.Add(item)
        Next

        ' Sent last, after _UC_Filtro_Busca is assigned, so bindings read the final visibility.
        Me.Envia_Propriedade_Alterada("Visibilidade_Usercontrol_Filtro")

    End Sub

#End Region

#Region " Sub Friend"

#Region " Botoes - Footer "

    Protected Overridable Sub B_Cancelar_Click() Handles B_Cancelar.Click
        Clicou_Cancelar()
    End Sub
    Protected Overridable Sub B_Ajuda_Click() Handles B_Ajuda.MouseUp
        Clicou_Help_Tela()
    End Sub
    ''' <summary>
    ''' Adds the two controls to their host panels as given. Unlike the constructor, it does not
    ''' store them in _UC_Lateral or _UC_Lateral_Minha_Lista.
    ''' </summary>
    Public Sub Adiciona_UserControls_Laterais(ByVal UserControl_Lateral As UserControl, ByVal UserControl_Lateral_Minha_Lista As UserControl)
        Me.UserControl_Lateral.Children.Add(UserControl_Lateral)
        Me.UserControl_Lateral_Minha_Lista.Children.Add(UserControl_Lateral_Minha_Lista)
    End Sub
#End Region

#Region " Sub Friend - Botoes - Barra Superior "

    Public Sub B_Minha_Lista_Click() Handles B_Minha_Lista.Click
        Mostra_Esconde_Minha_Lista()
    End Sub
    ''' <summary>
    ''' Toggles the my-list panel. When it is closed, this starts "Mostra_Minha_Lista", sets the
    ''' button Tag to False and moves focus to the my-list confirm button. When it is open, this
    ''' starts "Esconde_Minha_Lista" and sets the Tag to True. Titulo_Acao is re-sent afterwards so
    ''' its " Lista" suffix is re-read.
    ''' </summary>
    Public Sub Mostra_Esconde_Minha_Lista(Optional ByVal Somente_Esconder As Boolean = False)
        ' With Somente_Esconder = True, a closed panel is left alone and an open one is closed.
        ' This lets callers make sure the panel is hidden without risking opening it.
        If Not Me._Menu_Aberto And Somente_Esconder Then Exit Sub
        ' The new Storyboard is replaced in both branches by the resource that is found.
        Dim b As Storyboard = New Storyboard

        Me.B_Minha_Lista.Focus()
        If Not _Menu_Aberto Then
            _Menu_Aberto = True 'Lista
            b = Me.FindResource("Mostra_Minha_Lista")
            Me.B_Minha_Lista.Tag = False
            Me.B_Receber_Lista_Minha_Lista.Focus()
        Else
            b = Me.FindResource("Esconde_Minha_Lista")
            _Menu_Aberto = False
            Me.B_Minha_Lista.Tag = True

        End If
        b.Begin()
        Me.Envia_Propriedade_Alterada("Titulo_Acao")
    End Sub
    Protected Overridable Sub B_Nova_Busca_Click() Handles B_Nova_Busca.Click
        Clicou_Buscar()

    End Sub
    ''' <summary>
    ''' Hides the panel first, so the search results grid is visible when the search runs.
    ''' </summary>
    Protected Overridable Sub B_Nova_Busca_Minha_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Nova_Busca_Minha_Lista.Click
        Mostra_Esconde_Minha_Lista(True)
        Me.B_Nova_Busca_Click()
    End Sub
#End Region

#Region " Sub Friend - Filtro/Minha Lista/Grid "

    ''' <summary>
    ''' Rebuilds the controller's selection from the grid on every change: it clears the list, then
    ''' copies all selected rows. Clearing first keeps rows the user has deselected from lingering.
    ''' </summary>
    Private Sub DataGrid_Lista_Filtrada_SelectionChanged() Handles DataGrid_Lista_Filtrada.SelectionChanged
        Me.Controlador.Lista_Filtrada_Selecionados.Clear()
        If Me.DataGrid_Lista_Filtrada.SelectedItems.Count > 0 Then
            Me.Controlador.Lista_Filtrada_Selecionados.AddRange(Me.DataGrid_Lista_Filtrada.SelectedItems.ToObservableCollection(Of Entidade_Edicao)())
        End If
    End Sub

    ''' <summary>
    ''' The same mirroring for the my-list grid. The removal methods act on this list, not on the
    ''' grid directly.
    ''' </summary>
    Private Sub Minha_Lista_SelectionChanged() Handles DataGrid_Minha_Lista.SelectionChanged
        Me.Controlador.Minha_Lista_Selecionados.Clear()
        If Me.DataGrid_Minha_Lista.SelectedItems.Count > 0 Then
            Me.Controlador.Minha_Lista_Selecionados.AddRange(Me.DataGrid_Minha_Lista.SelectedItems.ToObservableCollection(Of Entidade_Edicao)())
        End If
    End Sub
    Protected Overridable Sub B_Adicionar_Click() Handles B_Adicionar.Click
        ' The controller adds whatever Lista_Filtrada_Selecionados currently holds, as kept up to
        ' date by the filtered grid's SelectionChanged handler.
        Me.Controlador.Adicionar_Selecionados()
        ' Needed so the title picks up the " Lista" suffix once the list is no longer empty.
        Me.Envia_Propriedade_Alterada("Titulo_Acao")
    End Sub

#End Region

#Region " Sub Friend - Botoes - Rodape "

    Protected Overridable Sub B_Receber_Click() Handles B_Receber.Click
        Clicou_Executar_Acao()
    End Sub
    ''' <summary>
    ''' Routed through B_Receber_Click so that an override of it also covers the my-list button and
    ''' F2.
    ''' </summary>
    Private Sub B_Receber_Minha_Lista_Click() Handles B_Receber_Lista_Minha_Lista.Click
        B_Receber_Click()
    End Sub
    Private Sub Menu_Opcoes_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem_Opcoes.Click
        ' Only the name "MENU_CONFIGURAR_TELA" triggers an action; any other menu name is ignored
        ' here.
        Dim nome_clicado As String = S9_Funcoes.Funcoes.Menus.Retorna_Menu_Clicado(e.OriginalSource)
        ' nome_clicado sempre deve ser const e publica para facilitar encontrar os menus
        If nome_clicado = "MENU_CONFIGURAR_TELA" Then
            Clicou_Menu_Configurar()
        End If
    End Sub

#Region " Botoes Minha lista "

#Region " Apagar Conta "
    ''' <summary>
    ''' These four phrase properties fill the tooltip and dialog texts. Their defaults speak of
    ''' accounts ("conta"), and derived screens override them to name their own items.
    ''' </summary>
    Public Overridable ReadOnly Property Parte_Frase_Tooltip_Remover As String
        Get
            Return "Remover conta da lista"
        End Get
    End Property


    Public Overridable ReadOnly Property Parte_Frase_Remover_Sem_Itens As String
        Get
            Return "uma conta"
        End Get

    End Property

    Public Overridable ReadOnly Property Parte_Frase_Remover As String
        Get
            Return "a(s) conta(s) selecionada(s)"
        End Get

    End Property


    Public Overridable ReadOnly Property Parte_Frase_Remover_Todos As String
        Get
            Return "de contas"
        End Get

    End Property
    ''' <summary>
    ''' With nothing selected, only a notice dialog is shown. Otherwise a Sim/Não dialog is created,
    ''' and the removal happens later in Evento_Remover_Da_Minha_Lista when that dialog completes.
    ''' </summary>
    Private Sub B_Limpar_Baixa_Minha_Lista_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Conta_Minha_Lista.Click
        Dim Msg_Lista_Sem_Selecao As String = "Selecione ao menos " & Parte_Frase_Remover_Sem_Itens & " para remover da lista."
        Dim Msg_Dialogo As String = "Deseja realmente remover da lista " & Parte_Frase_Remover & "?"
        If Me.DataGrid_Minha_Lista.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", Msg_Lista_Sem_Selecao, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Tamano_Pequeno, Nothing, Me.B_Apagar_Conta_Minha_Lista, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim Dialogo_Mensagem As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Remover", Msg_Dialogo, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Tamano_Pequeno, Nothing, Me.B_Apagar_Conta_Minha_Lista, False, "", True, False)
            AddHandler Dialogo_Mensagem.Dialogo_Concluido, AddressOf Evento_Remover_Da_Minha_Lista
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only an explicit "Não" cancels; any other result removes the rows currently in
    ''' Minha_Lista_Selecionados. If that empties the grid, the panel is hidden.
    ''' </summary>
    Private Sub Evento_Remover_Da_Minha_Lista(ByVal Dialogo_Mensagem As S9_Funcoes.Dialogo, ByVal Parametros As Dialogo_Concluido_EventArgs)
        If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub
        Me.Controlador.Remover_Selecionardos_Minha_Lista()
        If Me.DataGrid_Minha_Lista.Items.Count = 0 Then
            Me.Mostra_Esconde_Minha_Lista(True)
        End If
    End Sub
    ''' <summary>
    ''' An empty list gets a notice instead of a confirmation. The confirmation dialog is tied to
    ''' B_Minha_Lista rather than to the clear button.
    ''' </summary>
    Private Sub B_Apagar_Tudo_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Tudo.Click
        If Me.DataGrid_Minha_Lista.Items.Count = 0 Then
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "A lista está vazia.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Tamano_Pequeno, Nothing, Me.B_Apagar_Tudo, Nothing, "", TextAlignment.Center, False, True, False)
        Else
            Dim Msg_Dialogo As String = "Deseja realmente limpar toda a lista " & Parte_Frase_Remover_Todos & "?"
            Dim Dialogo_Mensagem As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, "Remover", Msg_Dialogo, {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", S9_Funcoes.Tamanhos_Dialogo_Modal.Tamano_Pequeno, Nothing, Me.B_Minha_Lista, False, "", True, False)
            AddHandler Dialogo_Mensagem.Dialogo_Concluido, AddressOf Evento_Limpar_Da_Minha_Lista
        End If


    End Sub

    Private Sub Evento_Limpar_Da_Minha_Lista(ByVal Dialogo_Mensagem As S9_Funcoes.Dialogo, ByVal Parametros As Dialogo_Concluido_EventArgs)
        If Dialogo_Mensagem.Botao_Selecionado = "Não" Then Exit Sub
        ' Selecting every row fires the selection handler, which fills Minha_Lista_Selecionados
        ' with all items. That lets the same "remove selected" call clear the whole list.
        Me.DataGrid_Minha_Lista.SelectAll()
        Me.Controlador.Remover_Selecionardos_Minha_Lista()
        ' The panel is always hidden afterwards, since the list is now empty.
        Me.Mostra_Esconde_Minha_Lista(True)
    End Sub

#End Region

#End Region

#Region " Teclas Rapidas "
    ''' <summary>
    ''' e.Handled is set True up front, and every branch with no match resets it to False, so unused
    ''' keys keep routing. Modifier state is read from the keyboard device. With no modifiers, F1
    ''' opens help, F2 runs the action, F11 searches, F4 adds and Escape closes. Ctrl+F2 toggles the
    ''' panel unconditionally, while Ctrl+Alt+L toggles it only when B_Minha_Lista is enabled. Alt
    ''' alone is never handled.
    ''' </summary>
    Private Sub Tela_Financeiro_Minha_Lista_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        e.Handled = True
        Dim isAltDown As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt)
        Dim isCtrlDown As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)
        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey. This maps
        ' it back so the Ctrl+Alt+L check can match.
        Dim Key As Key = If(e.Key = Windows.Input.Key.System, e.SystemKey, e.Key)

        If Not isCtrlDown And Not isAltDown Then
            Select Case e.Key
                Case Key.F1 ' Ajuda
                    S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
                Case Key.F2 ' Executar ultima ação/Executar ação no final da lista
                    ' With the panel open, F2 requires a non-empty my list. With it closed, it
                    ' requires the main action to be enabled. Both paths also need B_Minha_Lista
                    ' enabled, and both end in Clicou_Executar_Acao.
                    If Me._Menu_Aberto Then
                        If Me.B_Minha_Lista.IsEnabled AndAlso Me.Controlador.Minha_Lista.Count > 0 Then
                            Me.B_Receber_Lista_Minha_Lista.Focus()
                            Me.B_Receber_Minha_Lista_Click()
                        End If
                    Else
                        If Me.B_Minha_Lista.IsEnabled AndAlso Me.Disponibilidade_Botao_Acao_Principal Then
                            Me.B_Receber_Lista_Minha_Lista.Focus()
                            Me.B_Receber_Minha_Lista_Click()
                        End If
                    End If
                Case Key.F11 ' Buscar
                    If Me.Disponibilidade_Botao_Buscar Then
                        If Me.B_Nova_Busca.IsEnabled Then
                            Me.B_Nova_Busca_Click()
                        End If
                    End If
                Case Key.F4 ' Adicionar
                    If Me.B_Adicionar.IsEnabled Then Me.B_Adicionar_Click()
                Case Key.Escape ' Cancelar/fechar
                    ' This closes the screen directly, without calling Clicou_Cancelar.
                    If Me.B_Cancelar.IsEnabled Then Me.Fechar(False)
                Case Else
                    e.Handled = False
            End Select
        ElseIf isCtrlDown And Not isAltDown Then
            Select Case Key
                Case Key.F2
                    Me.Mostra_Esconde_Minha_Lista()
                Case Else
                    e.Handled = False
            End Select
        ElseIf isCtrlDown And isAltDown Then
            Select Case Key
                Case Key.L
                    If Me.B_Minha_Lista.IsEnabled Then Me.Mostra_Esconde_Minha_Lista()
                Case Else
                    e.Handled = False
            End Select
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region " Private "

    ''' <summary>
    ''' Loads the dictionary at the relative URI and returns the entry stored under the given key.
    ''' No return type is declared, so the result is typed Object.
    ''' </summary>
    Private Function Dicionario_Recursos(ByVal url As String, ByVal item As String)
        Dim tUri As Uri
        Dim DataDicionario As ResourceDictionary
        tUri = New Uri(url, UriKind.Relative)
        DataDicionario = Application.LoadComponent(tUri)
        Dim Mychave = New Object
        Mychave = DataDicionario.Item(item)
        Return Mychave


    End Function

#End Region

#Region " Espera "

    ''' <summary>
    ''' Shows a new waiting indicator over Tela_Raiz and Tela_Em_Si, passing an empty margin and the
    ''' optional callback to Modulo_Animacoes.
    ''' </summary>
    Protected Sub Exibir_Espera_Circular(Optional ByVal Callback As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)
        Me._Espera_Circular = New Espera_Circular

        Dim Margem As New System.Nullable(Of System.Windows.Thickness)

        Modulo_Animacoes.Exibir_Tela(Me._Espera_Circular, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Callback, Margem, True, Nothing)
    End Sub

    ''' <summary>
    ''' Hides the instance created by the last Exibir_Espera_Circular call and then drops the
    ''' reference.
    ''' </summary>
    Protected Sub Ocultar_Espera_Circular(Optional ByVal Callback As S9_Funcoes.Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(Me._Espera_Circular, 300, 0, True, Callback, False, Nothing)
        Me._Espera_Circular = Nothing
    End Sub

#End Region

#End Region

#Region " Eventos Personalizados "
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Every setter in this class notifies through here, so the string passed must match the
    ''' property name exactly, or bindings will not refresh.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(ByVal Properiedade As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(Properiedade))
    End Sub

#End Region

#Region " Log "
    ''' <summary>
    ''' Writes an interface-module, low-level log entry tagged with this screen's Tela_Enum and the
    ''' current branch's Ordem, with zero or empty values for the remaining fields.
    ''' </summary>
    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)
        S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log._01_Interface, Me.Tela_Enum, Tipo, S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log._1_Baixo, Descricao, 0L, 0R, "", S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub
#End Region

End Class
