#Region "Imports"

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classes.Classe_Permissoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

#End Region

''' <summary>
''' Time-clock screen with a running clock and tabs to record or correct punches. In forced mode it
''' refuses to close until a punch is saved.
''' </summary>
Public Class Tela_Livro_Ponto
    Inherits JaltaRioTela_Acoplavel

#Region "Variaveis Privadas"

    Private _Controlador_Lancar As Classe_Livro_Ponto
    Private _Controlador_Alterar As Classe_Livro_Ponto
    Private WithEvents _Temporizador As System.Windows.Threading.DispatcherTimer
    Private _Cronometro As New System.Diagnostics.Stopwatch
    Private _Ultimo_Decorrido As TimeSpan = TimeSpan.Zero
    Private _UC_Lancar As UC_Livro_Ponto_Lancar
    Private _UC_Alterar As UC_Livro_Ponto_Alterar
    Private _Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal
    Private _Obrigar_Ponto As Boolean = False

#End Region

#Region "Propriedades Publicas"

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Modulo_Pessoal_Ponto
        End Get
    End Property

    Public ReadOnly Property Controlador_Lancar As Classe_Livro_Ponto
        Get
            Return _Controlador_Lancar
        End Get
    End Property

    Public ReadOnly Property Controlador_Alterar As Classe_Livro_Ponto
        Get
            Return _Controlador_Alterar
        End Get
    End Property

    Public ReadOnly Property UC_Lancar As UC_Livro_Ponto_Lancar
        Get
            Return _UC_Lancar
        End Get
    End Property

    Public ReadOnly Property UC_Alterar As UC_Livro_Ponto_Alterar
        Get
            Return _UC_Alterar
        End Get
    End Property

    Public ReadOnly Property Obrigar_Ponto As Boolean
        Get
            Return _Obrigar_Ponto
        End Get
    End Property

#End Region

#Region "Construtores"

    ''' <summary>
    ''' 2015.84.6
    ''' </summary>
    Public Sub New(Optional Obrigar_Ponto As Boolean = False)

        'Inicia componentes visuais
        Me.InitializeComponent()

        'Prepara ambientes de inclusão e alteração
        _Controlador_Lancar = New Classe_Livro_Ponto("L")
        ' The two tabs use separate controllers, so state on one tab never leaks into the other.
        _Controlador_Alterar = New Classe_Livro_Ponto("A")

        'Cria datacontext padrão, de inclusão
        Me.DataContext = _Controlador_Lancar

        'Define se irá obrigar a exibição da tela de ponto
        _Obrigar_Ponto = Obrigar_Ponto

        'Recupera user controls da tela e define datacontex para eles
        _UC_Lancar = Slider_Menu.Retorna_UserControl(Of UC_Livro_Ponto_Lancar)()
        Me._UC_Lancar.Tela_Pai = Me
        Me._UC_Lancar.DataContext = _Controlador_Lancar
        _UC_Alterar = Slider_Menu.Retorna_UserControl(Of UC_Livro_Ponto_Alterar)()
        Me._UC_Alterar.Tela_Pai = Me
        Me._UC_Alterar.DataContext = _Controlador_Alterar

        'Confere se tela foi obrigada
        If _Obrigar_Ponto = True Then

            'Desabilita busca de funcionário e esconde senha
            _UC_Lancar.Funcionario_Codigo.Busca = False
            ' In forced mode the employee field is locked, the password is hidden and only the
            ' record tab stays usable.
            _UC_Lancar.Funcionario_Codigo.IsEnabled = False
            _UC_Lancar.Senha_Valor.Visibility = Windows.Visibility.Collapsed
            _UC_Lancar.Senha.Visibility = Windows.Visibility.Collapsed

            'Esconde grid da página de ponto
            JaltaRio_Funcoes.Modulo_Visibilidade.SetVisibilidade_Atual(_UC_Lancar.Grid_Conteudo_Horarios, True, Windows.Visibility.Collapsed, Nothing)

            'Desabilita aba de alteração
            Me.Aba_Alterar.IsEnabled = False

        End If

        'Atualiza a permissão dos usuários 
        _Controlador_Lancar.Controlador_Permissoes.Atualiza_Permissoes_Usuario()
        _Controlador_Alterar.Controlador_Permissoes.Atualiza_Permissoes_Usuario()

        'Cria, configura e inicia relogio
        _Temporizador = New System.Windows.Threading.DispatcherTimer
        _Temporizador.Interval = New TimeSpan(0, 0, 1)
        ' Runs from construction until Depois_Fechar stops it.
        _Temporizador.Start()
        _Cronometro.Start()

    End Sub

#End Region

#Region "Manipuladores de Eventos"

    Private Sub Temporizador_Tick(sender As Object, e As EventArgs) Handles _Temporizador.Tick

        ' Time is counted forward from Data_Hora by the time measured since the previous tick
        ' rather than reread from the system clock. Data_Hora must already hold a value, since
        ' .Value is read. For example, 08:59:59 becomes 09:00:00 one second later.
        Dim _Decorrido As TimeSpan = _Cronometro.Elapsed
        _Controlador_Lancar.Data_Hora = Controlador_Lancar.Data_Hora.Value.Add(_Decorrido - _Ultimo_Decorrido)
        _Ultimo_Decorrido = _Decorrido
        _Controlador_Lancar.Horario = _Controlador_Lancar.Data_Hora.Value.ToString("HH:mm:ss")

    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(sender As Object, e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        'Não irá fechar a tela indiscriminadamente se estamos obrigando a gravação de ponto
        If _Obrigar_Ponto = True Then

            'Mostra aviso sobre obrigatoriedade e efetua bloqueio
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Você não pode sair antes de informar um horário e gravar um registros.", , , False, "", Tamanhos_Dialogo_Modal.M, , _UC_Lancar.B_Sair)
            ' Cancelling here blocks closing from the header buttons. Window-level closes are
            ' handled in Janela_Responsavel_Closing.
            e.Cancelar = True

        End If

    End Sub

    Private Sub Botoes_Controle_Tela_Depois_Fechar() Handles Botoes_Controle_Tela.Depois_Fechar

        'Interrompe relogio
        _Temporizador.Stop()
        ' The timer is stopped before release so Tick no longer fires for a closed screen.
        _Temporizador = Nothing

        'Chama garbage collector agressivamente
        GC.Collect()

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        'Não deixa maximizar a tela
        e.Handled = True

    End Sub

    Private Sub Tela_Livro_Ponto_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        'Barra as teclas de navegação da janela
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.Escape
                Me.Fechar(False)

            Case Else
                'Não estamos manipulando a tecla pressionada
                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Livro_Ponto_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Variaveis
        Static _Primeira_Exibicao As Boolean = False

        'Tela já foi inicializada
        If _Primeira_Exibicao = True Then Exit Sub

        'Primeira exibição executada
        _Primeira_Exibicao = True

        'efetua ajuste no botão de fechar
        If TypeOf Janela_Responsavel Is JaltaRioControls.JaltaRioJanela_Host Then
            ' In forced mode the host's own close button is disabled. The Closing handler catches
            ' every other way the window could close.
            CType(Janela_Responsavel, JaltaRioControls.JaltaRioJanela_Host).Permitir_Fechar = Not Me.Obrigar_Ponto
            AddHandler Janela_Responsavel.Closing, AddressOf Janela_Responsavel_Closing
        End If

        'Põe foco no primeiro KeyBoardFocus possivel
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    Private Sub Janela_Responsavel_Closing(sender As Object, e As CancelEventArgs)

        'Se tela foi cancelada, não deixa fechar a janela
        If Me.Obrigar_Ponto = True Then

            'Bloqueia o fechamento da janela
            e.Cancel = True

            'Confere se grid principal está habilitado, ou seja, exibição esta ok
            If Not Me.Tela_em_Si.IsEnabled Then Exit Sub

            'Exibe mensagem de aviso
            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "Você não pode sair antes de informar um horário e gravar um registro.", , , False, "", , , _UC_Lancar.B_Sair)

        End If

    End Sub

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' The flag must be cleared before Fechar. Otherwise Antes_Fechar and the window Closing
    ''' handler would cancel this close.
    ''' </summary>
    Public Sub Gravacao_Obrigatoria_Finalizada()

        'Permite fechamento da tela
        _Obrigar_Ponto = False

        'Fecha tela
        Botoes_Controle_Tela.Fechar()

    End Sub

#End Region

End Class
