' Runs a report screen: the print button, or Ctrl+P, asks the controller (also the screen's
' DataContext) to run the report search with its three check flags, then logs the print. A
' validation failure from that search is routed to the matching date picker in the advanced user
' control, which gets the error text and is selected once the warning dialog closes. When the
' controller raises Pesquisa_Concluida with no exception, the single wait animation is shown, and
' its callback opens the reports on the dispatcher and then hides the animation.
' Relatorio.Retorno_Foco is pointed at the print button so that focus comes back there.
Option Strict Off
Option Explicit On


Imports System.ComponentModel
Imports System.Windows.Threading
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Recursos
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Excecao
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes

Partial Public Class Tela_Rel_Cli_For_Normal
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

#Region "   ATRIBUTOS"

#Region "   GERAIS"
    'Cria o Controlador
    Public WithEvents Controlador As New Classe_Cli_For_Relatorio
    Public Property Controlador_Cobranca As New Classe_Cli_For_Cobranca_Relatorio

#Region "   USERCONTROLS"
    ''' <summary>
    ''' Fetched from the slider menu items in the constructor and used later to route validation
    ''' errors and initial focus to the right tab and control.
    ''' </summary>
    Private _UC_Rel_Cli_For_Normal_Geral As UC_Rel_Cli_For_Normal_Geral
    Private _UC_Rel_Cli_For_Normal_Selecao As UC_Rel_Cli_For_Normal_selecoes
    Private _UC_Rel_Cli_For_Avancado As UC_Rel_Cli_For_Avancado

#End Region
#End Region

#Region "ANIMAÇÃO"
    ''' <summary>
    ''' One instance is shared by the search handler and the print click, so a Parent of Nothing is
    ''' taken to mean it is not on screen.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
#End Region

#End Region

#Region "   EVENTOS"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "   CONSTRUTOR"
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        '   Guarda os usercontrols contidos nos itens do slider menu 
        _UC_Rel_Cli_For_Normal_Selecao = Slider_Menu.Retorna_UserControl(Of UC_Rel_Cli_For_Normal_selecoes)()
        _UC_Rel_Cli_For_Normal_Geral = Slider_Menu.Retorna_UserControl(Of UC_Rel_Cli_For_Normal_Geral)()
        _UC_Rel_Cli_For_Avancado = Slider_Menu.Retorna_UserControl(Of UC_Rel_Cli_For_Avancado)()

        ' Markup bindings on this screen resolve against the controller, so they read and write
        ' its properties, such as the check flags passed to the search.
        Me.DataContext = Controlador

    End Sub
#End Region

#Region "   FUNÇÕES"
    ''' <summary>
    ''' A failed search only shows its message, and focus moves on after the dialog closes. Without
    ''' an error, the wait screen is shown with a callback that opens the reports.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As System.Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True

        'Trata a exception
        If e.Exception IsNot Nothing Then

            ' MoveFocusNext goes in the same callback slot where btnImprimir_Click passes its
            ' lambda that reselects a tab.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, AddressOf MoveFocusNext, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        'Exibe a tela de Espera
        Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, AddressOf FocusAndOpenReports, Nothing, True, Nothing)

    End Sub

    Private Sub MoveFocusNext()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' BeginInvoke queues the opening after the current dispatcher work, so Exibir_Tela returns
    ''' first. The wait screen is hidden only after Abrir_Relatorios returns.
    ''' </summary>
    Private Sub FocusAndOpenReports()
        Relatorio.Retorno_Foco = btnImprimir
        Me.Dispatcher.BeginInvoke(Sub()
                                      Controlador.Abrir_Relatorios()
                                      Modulo_Animacoes.Ocultar_Tela(Tela_Espera)
                                  End Sub)
    End Sub
#End Region

#Region "   OPERAÇÕES"

#Region "   BOTOES"


    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' These defaults apply when a validation field name matches no case: the dialog callback
        ' then selects the general tab and the print button.
        Dim controle As Object = btnImprimir
        Dim mensagem As String = ""
        Dim UC As UserControl

        UC = _UC_Rel_Cli_For_Normal_Geral

        Try
            Controlador.Pesquisar_Cliente_Fornecedor_Relatorio_Normal(Controlador.chk_Contatos, Controlador.chk_Credito, Controlador.chk_Dados)

            Dim tipo_relatorio As String = Ex_Enumeradores.Ler_Nome(Controlador.Tipo_Relatorio)
            Dim msg_log As String = "Imprimiu relatório - " & tipo_relatorio
            Log.Log.Escrever(Log.Enum.Modulo.Vendas, Log.Enum.Telas.Rel_Cli_For_Normal, Log.Enum.Acao_INTERMEDIARIO.Imprimiu, msg_log)
        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' With controle typed Object under Option Strict Off, Mensagem_Erro is set late-bound,
            ' so a control without that member would throw at run time.
            Select Case ex.Nome_Campo

                Case "Data Inicial"
                    controle = _UC_Rel_Cli_For_Avancado.dtp_De
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado
                Case "Data Final"

                    controle = _UC_Rel_Cli_For_Avancado.dtp_Ate
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado

                Case "Data"
                    controle = _UC_Rel_Cli_For_Avancado.dtp_Copra
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado
                Case "Data Inicial Compra Cliente"
                    controle = _UC_Rel_Cli_For_Avancado.DatePicker_Data_Compraram_Inicial
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado
                Case "Data Final Compra Cliente"
                    controle = _UC_Rel_Cli_For_Avancado.DatePicker_Data_Compraram_Final
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado
            End Select

            mensagem = ex.Message

            ' The lambda captures UC and controle and runs after the dialog closes, switching the
            ' slider to the tab that holds the faulty control.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub()
                                                                                                                                              Slider_Menu.Seleciona_UserControl(UC, controle)
                                                                                                                                          End Sub, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            ' Only "Data Inicial" is mapped here. Any other field name keeps the general-tab
            ' defaults.
            Select Case ex.Nome_Campo


                Case "Data Inicial"
                    controle = _UC_Rel_Cli_For_Avancado.dtp_De
                    controle.Mensagem_Erro = ex.Message
                    UC = _UC_Rel_Cli_For_Avancado

            End Select

            mensagem = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Nothing, Sub()
                                                                                                                                              Slider_Menu.Seleciona_UserControl(UC, controle)
                                                                                                                                          End Sub, "", TextAlignment.Center, False, True, False)
            Exit Sub
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, controle, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

        'Exibe a tela de Espera
        ' Not again when the search's handler has shown it already: showing it anew would drop
        ' the callback that opens the reports.
        If Tela_Espera.Parent Is Nothing Then Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

        'Define que o Focus sera trazido pelo relatorio
        Relatorio.Retorno_Foco = btnImprimir

    End Sub

#End Region

#Region "   BOTOES"
    Private Sub Tela_Rel_Cli_For_Normal_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Set first and reset to False below for every key except Ctrl+P and Escape, so other keys
        ' keep routing to other handlers.
        e.Handled = True

        ' Masking ignores other modifiers. For example, Ctrl+Shift gives Control Or Shift, and
        ' And-ing with Control leaves Control, so the test is True.
        Dim Control_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Control_Pressionado Then
                    ' Calls the handler directly, so the shortcut does nothing while the button is
                    ' disabled.
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Cli_For_Normal_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' In an instance method a VB Static local persists per instance, so this body runs only on
        ' the first Loaded of this screen, even if Loaded fires again.
        Static _loadHandled As Boolean = False

        If _loadHandled Then Return
        _loadHandled = True

        'Desabilita o acoplamento se for o módulo fiscal
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False

        ' Starts the user on the general tab's text field.
        _UC_Rel_Cli_For_Normal_Geral.Text_Cli_For.Focus()
    End Sub
#End Region

#End Region

End Class
