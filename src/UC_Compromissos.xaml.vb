' Shows a list of appointment notices bound to a controller taken through the parent screen, and
' runs a reminder check for the session. Configurar binds the list and starts one class-level
' timer shared by every instance. Its ticks ask Classe_Compromissos for the logged-in user's due
' appointments and open one reminder window per appointment, keeping each shown Ordem so none
' opens twice. A click on a button inside a list item passes the access check for "Compromissos"
' and opens the appointments screen through the menu's Desacoplar, not the clicked record.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Email
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados

Public Class UC_Compromissos

#Region "Variaveis"

    ''' <summary>
    ''' Number passed both to the help opened on F1 and to each log this board writes.
    ''' </summary>
    Public Property Tela_Enum As Enumerador.Tela_Origem_Logs = 125

    Private _Tela_Pai As UC_Telas_Escritorio
    Public ReadOnly Property Tela_Pai As UC_Telas_Escritorio
        Get
            Return _Tela_Pai
        End Get
    End Property

    Private WithEvents _Controlador As Classe_Aviso_Compromissos
    Public ReadOnly Property Controlador As Classe_Aviso_Compromissos
        Get
            ' Cached on first read; Tela_Pai must already be set by Configurar, or the walk to the
            ' parent's controller fails.
            If _Controlador Is Nothing Then _Controlador = Me.Tela_Pai.Tela_Pai.Controlador.Controlador_Aviso_Compromissos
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
        Me._Tela_Pai = Tela_Pai
        Me.DataContext = Controlador

        ' The user's appointments are reminded of as they fall due, checked each minute from the first board on by one
        ' check for the session, which a later board does not start again.
        If Not _Lembrete.IsEnabled Then _Lembrete.Start()
    End Sub

    ''' <summary>
    ''' Being Shared, the timer, the reader and the set of shown Ordem values belong to the class
    ''' and outlive any one board, so a second board reuses them.
    ''' </summary>
    Private Shared WithEvents _Lembrete As New System.Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.Zero}
    Private Shared ReadOnly _Controlador_Lembrete As New Classe_Compromissos
    ''' <summary>
    ''' Add returns False for an Ordem already present and nothing here removes entries, so each
    ''' appointment opens at most one reminder per session. Example: if one check returns 7 and the
    ''' next returns 7 and 9, only 9 opens a window the second time.
    ''' </summary>
    Private Shared ReadOnly _Lembrados As New HashSet(Of Integer)

    ''' <summary>The first tick (as soon as the board is up) checks the appointments, the next ones each minute.</summary>
    Private Shared Sub _Lembrete_Tick(sender As Object, e As EventArgs) Handles _Lembrete.Tick
        ' Set before the check, so a check that throws still leaves the one-minute pace in place.
        _Lembrete.Interval = TimeSpan.FromMinutes(1)
        Lembrar_Compromissos()
    End Sub

    ''' <summary>Opens the reminder (Tela_Compromissos_Lembrar) of each of the user's appointments due and not reminded yet.</summary>
    Private Shared Sub Lembrar_Compromissos()
        Try
            ' Read anew on each tick and limited to the logged-in user's Ordem.
            For Each Compromisso In _Controlador_Lembrete.Compromissos_A_Lembrar(Ambiente.Usuario_Atual.Instancia.Ordem)
                If _Lembrados.Add(Compromisso.Ordem) Then
                    Dim Lembrete As New Tela_Compromissos_Lembrar(Compromisso.Ordem)
                    Lembrete.Show()
                End If
            Next
        Catch ex As Exception
            ' The appointments could not be read (the database is out of reach): the next minute tries again.
            ISDebug.Print(ex, "Lembrar_Compromissos")
        End Try
    End Sub

#End Region

#Region "Tela"

    Private Sub UC_Compromissos_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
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
        ' keeps the click handler from being added twice.
        Static _handlerAttached As Boolean = False
        If _handlerAttached Then Return
        _handlerAttached = True

        ListBox_Compromissos.AddHandler(Primitives.ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Button_ListBox_Click))

    End Sub

    Private Sub Button_ListBox_Click(sender As Object, e As RoutedEventArgs)
        ' Walks up from the element actually clicked to its list item; a click outside any item
        ' finds none and ends below.
        Dim _Item = CType(Arvore_Visual.Localiza_Visual_Parent(Of JaltaRioListBoxItem)(
                           CType(e.OriginalSource, UIElement), Nothing), FrameworkElement)
        If _Item Is Nothing Then Exit Sub
        ' The item's DataContext is only checked for Nothing; the screen opened below is not given
        ' this item.
        Dim _Aviso = _Item.DataContext
        If _Aviso Is Nothing Then Exit Sub

        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Compromissos", Classe_Segurancas.Tipo_Funcao.Acessar,
                                                     Tela_Pai.Tela_Pai.Menu_Pai, "", True) Then Exit Sub

        ' A new screen is built and configured on every click before being handed to the menu.
        Dim _Tela_Compromissos = New Tela_Compromissos
        _Tela_Compromissos.Configurar(Tela_Pai.Tela_Pai.Menu_Pai, Tela_Pai.Tela_Pai.Menu_Pai.Escritorio, "Compromissos", False)

        Tela_Pai.Tela_Pai.Menu_Pai.Desacoplar(_Tela_Compromissos, False)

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
