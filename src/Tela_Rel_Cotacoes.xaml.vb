' Report screen for currency quotations. The constructor creates the controllers and binds the
' view to Controlador. The print action first rejects currency key 1. It then looks up the current
' quote for the chosen currency, runs Pesquisar_Cotacoes and logs the print. When Controlador
' raises Pesquisa_Concluida, the screen shows either an error dialog or a circular wait indicator.
' Keyboard shortcuts route to print, help and close, and a currency picked in the picker fills the
' currency detail and animates the screen to the picker's minimum size.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Utilitarios_Dados.Utilitarios
Imports S9_Classe_Dados.Util
Imports S9_Funcoes
Imports Enum_LOG = S9_Classe_Dados.Util.Log.[Enum]

Partial Public Class Tela_Rel_Cotacoes
    Implements INotifyPropertyChanged

#Region "Variaveis"

    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda when F1 is pressed, so help opens for this screen.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs._1107_F300_Cadastros_Cotacoes

    ''' <summary>
    ''' Declared WithEvents so that whatever instance is assigned here has its Selecionou_Entidade
    ''' event routed to the handler below.
    ''' </summary>
    Private WithEvents _Busca_Basico_Moedas As Tela_Busca_Basicos(Of S9_Classe_Dados.Moedas, S9_Classe_Dados.Moedas)

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Serves as the DataContext and holds Detalhe_Moeda_Cotacao, the selected currency. WithEvents
    ''' hooks its Pesquisa_Concluida event to Controlador_Pesquisa_Concluida.
    ''' </summary>
    Public WithEvents Controlador As Classe_Cotacoes_Relatorio

    ''' <summary>
    ''' Used by the print action to look up the quote of the selected currency at the current time.
    ''' </summary>
    Public Property Controlador_Cotacao As Classe_Cotacoes
        Get
            Return _Controlador_Cotacao
        End Get
        Set(value As Classe_Cotacoes)
            _Controlador_Cotacao = value
        End Set
    End Property
    Private _Controlador_Cotacao As Classe_Cotacoes

    ''' <summary>
    ''' A separate instance from Controlador, created in the constructor and exposed through this
    ''' backing-field property.
    ''' </summary>
    Public Property Controlador_Moeda_Cotacao As Classe_Cotacoes_Relatorio
        Get
            Return _Controlador_Moeda_Cotacao
        End Get
        Set(value As Classe_Cotacoes_Relatorio)
            _Controlador_Moeda_Cotacao = value
        End Set
    End Property
    Private _Controlador_Moeda_Cotacao As Classe_Cotacoes_Relatorio

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Declared to satisfy INotifyPropertyChanged.
    ''' </summary>
    Public Event PropertyChanged(sender As System.Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "Metodos"

#End Region

#Region "Construtores"

    ''' <summary>
    ''' The controllers are created before InitializeComponent, so they already exist while the XAML
    ''' loads. DataContext is set last, after the visual tree exists.
    ''' </summary>
    Sub New()

        ' Esta chamada é exigida pelo Windows Form Designer.
        Controlador = New Classe_Cotacoes_Relatorio
        Controlador_Cotacao = New Classe_Cotacoes
        Controlador_Moeda_Cotacao = New Classe_Cotacoes_Relatorio
        InitializeComponent()
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        DataContext = Controlador
    End Sub

#End Region

#Region "Funções"

    Dim Tempo As Decimal = 100
    ''' <summary>
    ''' Takes no parameters (VB relaxed delegate), so the Ctrl+P shortcut can call it directly as
    ''' well as the button.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Ctr_Focus As Object = Nothing
        Dim Mensagem_erro As String = ""

        Try
            ' Key 1 is rejected. The throw is caught just below, which routes it through the same
            ' Campo_Incorreto handling: the field error text, a dialog and an early exit so
            ' nothing is printed.
            If Controlador.Detalhe_Moeda_Cotacao.Valor_Chave = 1 Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Moeda", "A moeda 1 deve ser a moeda corrente do país e não pode ter cotações.")
            End If
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            If ex.Nome_Campo = "Moeda" Then
                Ctr_Focus = Text_Moeda
                Text_Moeda.Mensagem_Erro = ex.Message
                Mensagem_erro = ex.Message
                ' Text_Moeda is passed as the focus control argument of the dialog.
                Dim d As New Dialogo(Tela_Raiz,
                                     Tela_Em_Si,
                                    "Atenção",
                                    Mensagem_erro,
                                    Nothing,
                                    Nothing,
                                    False,
                                    "",
                                    Tamanhos_Dialogo_Modal.Padrao,
                                    Nothing,
                                    Ctr_Focus,
                                    False,
                                    "",
                                    True,
                                    False)
                Exit Sub
            End If
        End Try

        ' The quote lookup runs only when a currency key is set, and it uses Now as the reference
        ' moment.
        If Not IsNothing(Controlador.Detalhe_Moeda_Cotacao.Valor_Chave) Then
            Controlador_Cotacao.Buscar_Cotacao(Controlador.Detalhe_Moeda_Cotacao.Valor_Chave, Now)
            Try
                ' If converting Valor_Chave to Integer throws, an error dialog is shown, but
                ' execution continues to the report search below.
                Dim Codigo As Integer = Controlador.Detalhe_Moeda_Cotacao.Valor_Chave
            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Ctr_Focus, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If
        Try
            ' The log entry is written only if Pesquisar_Cotacoes returns without throwing. The
            ' outcome of the search is handled in Controlador_Pesquisa_Concluida.
            Controlador.Pesquisar_Cotacoes()
            Dim Mensagem As String
            Mensagem = "Imprimiu relatório"
            Log.Log.Escrever(Enum_LOG.Modulo.Cadastros, Enum_LOG.Telas.Rel_Cotacoes, Enum_LOG.Acao_INTERMEDIARIO.Impressao, Mensagem)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Ctr_Focus, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

    ''' <summary>
    ''' Handled is set True first and reset to False for unrecognised keys, so those keys keep
    ''' routing to other controls.
    ''' </summary>
    Private Sub Tela_Rel_Cotacoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown


        e.Handled = True
        ' Uses a bitwise test, so Ctrl+Shift+P also counts as Ctrl.
        Dim Ctrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If Ctrl Then
                    If btnImprimir.IsEnabled Then
                        btnImprimir_Click()
                    End If
                Else
                    ' A plain P is left unhandled so it can still be typed into text fields.
                    e.Handled = False
                End If
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Rel_Cotacoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance between calls. Loaded
        ' can fire again when the element re-enters the visual tree, but Text_Moeda receives focus
        ' only the first time.
        Static _focusApplied As Boolean = False
        If _focusApplied Then
            Exit Sub
        End If
        _focusApplied = True
        Text_Moeda.Focus()
    End Sub

    ''' <summary>
    ''' Only the first selected entity is used. A Nothing list leaves the detail untouched, but the
    ''' resize animation below still runs.
    ''' </summary>
    Private Sub _Busca_Basico_Moedas_Selecionou_Entidade(Entidades_Selecionada As System.Collections.Generic.List(Of S9_Classe_Dados.Moedas)) Handles _Busca_Basico_Moedas.Selecionou_Entidade
        Dim AnimationDuration As Decimal = 100
        If Not IsNothing(Entidades_Selecionada) Then
            ' Desabilita_Buscas wraps the three assignments so that setting them does not trigger
            ' searches. It is cleared again once Valor_Salvar, Valor_Chave and Valor_Detalhe are
            ' consistent.
            Controlador.Detalhe_Moeda_Cotacao.Desabilita_Buscas = True
            Controlador.Detalhe_Moeda_Cotacao.Valor_Salvar = Entidades_Selecionada.First.Ordem
            Controlador.Detalhe_Moeda_Cotacao.Valor_Chave = Entidades_Selecionada.First.Codigo
            Controlador.Detalhe_Moeda_Cotacao.Valor_Detalhe = Entidades_Selecionada.First.Nome
            Controlador.Detalhe_Moeda_Cotacao.Desabilita_Buscas = False
        End If

        ' The screen animates from its current actual size to 480 wide by 350 high over
        ' AnimationDuration (100). The completion callbacks then fix Height and Width to those
        ' values, because the animations themselves do not set them.
        _Busca_Basico_Moedas.MinHeight = 350
        _Busca_Basico_Moedas.MinWidth = 480
        Dim HostWindow As Window = Janela_Responsavel
        Dim TargetElement As FrameworkElement = Me
        Modulo_Animacoes.Animar_Altura(TargetElement, CInt(TargetElement.ActualHeight), CInt(_Busca_Basico_Moedas.MinHeight), Nothing, AnimationDuration, 0,
                                       Sub()
                                           TargetElement.Height = _Busca_Basico_Moedas.MinHeight
                                           ' The host window is resized only when it is a
                                           ' JaltaRioJanela_Host.
                                           If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                               HostWindow.Width = _Busca_Basico_Moedas.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(TargetElement, CInt(TargetElement.ActualWidth), CInt(_Busca_Basico_Moedas.MinWidth), Nothing, AnimationDuration, 0,
                                        Sub()
                                            ' The picker is set to opacity 0 before Exibir, so it
                                            ' fades in once the width animation finishes.
                                            _Busca_Basico_Moedas.Opacity = 0
                                            JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Busca_Basico_Moedas, AnimationDuration, 0, Nothing, True)
                                            TargetElement.Width = _Busca_Basico_Moedas.MinWidth
                                            If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                HostWindow.Height = _Busca_Basico_Moedas.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

#End Region

#Region "Eventos Controlador"

    ''' <summary>
    ''' The event is marked handled. An exception produces a warning dialog whose callback moves
    ''' focus to the next element; otherwise a circular wait indicator is shown through Exibir_Tela.
    ''' </summary>
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        e.Handled = True
        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Padrao, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)),
                           "", TextAlignment.Center, False, True, False)
        Else
            Dim WaitIndicator As New Espera_Circular
            S9_Funcoes.Exibir_Tela(WaitIndicator, Tela_Raiz, Tela_Em_Si, False, 300, 0, True, Nothing, Nothing, True, Nothing)
        End If
    End Sub

#End Region

End Class
