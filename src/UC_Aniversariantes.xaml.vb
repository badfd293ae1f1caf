' Shows a list of Agenda records bound to a controller taken through the parent screen, and opens
' a record when a button inside a list item is clicked. Configurar must run first, since it stores
' the parent that the controller lookup walks through. A click bubbles up to the list and is
' traced back to its item and record. It then passes the access check for "Agenda" and docks a
' search screen opened on that record.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes.Arvore_Visual
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados

Public Class UC_Aniversariantes

#Region "Variaveis"

    ''' <summary>
    ''' Number passed both to the help opened on F1 and to each log this board writes.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = 124

    Private _Tela_Pai As UC_Telas_Escritorio
    Public ReadOnly Property Tela_Pai As UC_Telas_Escritorio
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Aviso_Agenda_Aniversariantes
    ''' <summary>
    ''' Fetched on first read through the parent's parent and then kept; reading it before
    ''' Configurar has set Tela_Pai fails, as there is no parent to walk through.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Aviso_Agenda_Aniversariantes
        Get
            If _Controlador Is Nothing Then _Controlador = Me.Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Agenda_Aniversariantes
            Return _Controlador
        End Get
    End Property

    Private _Espera_Circular As New Espera_Circular
    Private _Quantidade_Registros_Originais As Long = 0

    Private _Inicializado As Boolean = False

#End Region

#Region "Montagem Inicial"

    Sub New()

        ' Essa chamada requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public Sub Configurar(ByVal Tela_Pai As UC_Telas_Escritorio)
        ' The parent is stored before binding because reading Controlador resolves through
        ' Tela_Pai.
        Me._Tela_Pai = Tela_Pai
        Me.DataContext = Controlador
    End Sub

#End Region

#Region "Tela"

    Private Sub UC_Aniversariantes_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset for every other key, so only F1 stops here and other
        ' keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Input.Key.F1
                Abrir_Ajuda(Me.Tela_Enum)
            Case Else
                e.Handled = False
                Return
        End Select
    End Sub

    Private Sub Tela_Grade_Avisos(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the board re-enters a visual tree; this per-instance flag
        ' keeps the click handler from being added twice, which would open two screens per click.
        Static _handlerAttached As Boolean = False
        If _handlerAttached Then Return
        _handlerAttached = True

        ' Click from buttons inside the items bubbles up to the list, so one handler serves every
        ' item.
        ListBox_Aniversariantes_Agenda.AddHandler(Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Button_ListBox_Click))

    End Sub

    Private Sub Button_ListBox_Click(sender As Object, e As RoutedEventArgs)

        ' Walks up from the element actually clicked to its list item; a click outside any item
        ' finds none and ends below.
        Dim _Visual_clicado As JaltaRioListBoxItem = Localiza_Visual_Parent(Of JaltaRioListBoxItem)(CType(e.OriginalSource, UIElement), Nothing)

        Dim _Visual As FrameworkElement = CType(_Visual_clicado, FrameworkElement)
        If _Visual Is Nothing Then Exit Sub

        Dim _Aviso As Agenda = _Visual.DataContext
        If _Aviso Is Nothing Then Exit Sub

        'Sempre que chamar alguma tela através do Treeview/Avisos, precisa saber se o usuário logado tem permissão de
        'acesso a instância

        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Agenda", Classe_Segurancas.Tipo_Funcao.Acessar, Tela_Pai.Tela_Pai.Menu_Pai, "", True) Then Exit Sub

        Dim _Tela_Busca As New Tela_Busca_Simples(Of S9DbContext, Agenda, Agenda_Detalhes, Classe_Agenda, Tela_Agenda)(
            "Agenda - Busca", New String() {"Busca_Simples_Agenda", "Busca_Media_Agenda", "Busca_Completa_Agenda"}, "Estilo_Expander_Busca_Escritorio",
                    "Estilo_Borda_Externa_Escritorio", "Nome", New AgendaFilterSearchScreen, New Tela_Agenda_Busca_Contatos,
                    Nothing, True, False, Nothing, "Outros Telefones", "Últimos Acessados", Nothing, True, Nothing, False,
                    Ambiente.Versao_Shop.Normal, Nothing, Nothing, Nothing, "", Nothing)


        ' The edit screen loads the clicked record by its Ordem before the search screen is
        ' configured and docked.
        _Tela_Busca.Tela_Edicao.Editar(_Aviso.Ordem, True, 0, True)

        _Tela_Busca.Configurar(Tela_Pai.Tela_Pai.Menu_Pai, Tela_Pai.Tela_Pai.Menu_Pai.Escritorio, "Agenda", False)

        Tela_Pai.Tela_Pai.Menu_Pai.Acoplar(_Tela_Busca)
    End Sub

#End Region

#Region "Metodos"

    Public Sub Atualizar_Grid(ByVal Configuracoes_Funcionarios As Classe_Funcionarios_Configuracoes_Avisos)
    End Sub

#End Region

#Region "Log"

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log, Optional ByVal Buscados As String = "")
        ' Logged under the office module at Info level, tagged with this board's number and the
        ' current branch's Ordem; Buscados stays empty unless the caller passes search terms.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Escritorio, Me.Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Info, Descricao, 0, 0, Buscados, Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

End Class
