' Edits the accounts-receivable configuration held by the controller passed to the constructor,
' which also becomes the DataContext for the bindings. A DirtyChecker watches the root grid, and
' its dirty flag alone switches the save button on and off. On the first Loaded event the checker
' is started before the controller loads the stored settings. Saving requires a fee
' chart-of-accounts value, asks the controller to save, logs the change and restarts the checker.
' Leaving asks for confirmation when changes are pending, discards them on the controller, logs
' and hides the screen, and F2 and Escape lead to save and leave.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.ComponentModel

Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Funcoes
Imports JaltaRio_Funcoes
Imports S9_Funcoes.Mensagem
Imports S9_DirtyChecker
Imports S9_Excecao

Public Class UC_Financeiro_Manutencao_Receber_Configuracao
    ''' <summary>
    ''' Declared WithEvents so the DirtyChanged handler below can attach through Handles.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker

    Public ReadOnly Property Controlador_Configuracao As Classe_Financeiro_Contas_Configuracoes_v2

    ''' <summary>
    ''' Exposes the slider menu pages so validation errors can reach a field on a specific page.
    ''' </summary>
    Public ReadOnly Property UC_Geral As UC_Financeiro_Manutencao_Receber_Configuracao_Geral
        Get
            Return Me.Menu_Geral.UserControl
        End Get
    End Property

    Public ReadOnly Property UC_Cheques_Cartao As UC_Financeiro_Manutencao_Receber_Configuracao_Cheque_Cartao
        Get
            Return Me.Menu_Cheques.UserControl
        End Get
    End Property

    Sub New(ByVal Controlador As Classe_Financeiro_Contas_Configuracoes_v2)
        InitializeComponent()

        _DChecker = New DirtyChecker
        ' Only changes inside Grid_Raiz are tracked.
        _DChecker.Container = Me.Grid_Raiz

        Me._Controlador_Configuracao = Controlador
        Me.DataContext = _Controlador_Configuracao
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Returns early when the user declines to leave with pending changes, so nothing is
        ' discarded, logged or hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Drops unsaved edits on the controller, which outlives this screen's bindings.
        _Controlador_Configuracao.Cancela_Alteracoes()

        Log.Log.Escrever(Log.Enum.Modulo.Financeiro, Log.Enum.Telas.Financeiro_Configuracao_Contas_Receber, Log.Enum.Acao_BASICO.Saiu_Tela)

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub UC_Financeiro_Manutencao_Receber_Configuracao_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance, so a repeated Loaded
        ' event does not restart tracking or reload the settings.
        Static Ja_Carregou As Boolean

        If Ja_Carregou Then Exit Sub
        Ja_Carregou = True

        _DChecker.Start()

        Controlador_Configuracao.Carregar_Configuracoes_Anteriores()
    End Sub


    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Keeps saving possible only while something has changed.
        Me.B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            ' A Nothing Valor_Salvar means no fee account has been chosen, which blocks the save.
            If Me.Controlador_Configuracao.Detalhe_Plano_Contas3_Taxa.Valor_Salvar Is Nothing Then
                Throw New Excecoes.Validacao.Campo_Obrigatorio_Branco("Plano de Contas - Taxa Adm.")
            End If

            Me.Controlador_Configuracao.Salvar_Configuracoes(False)

            Log.Log.Escrever(Log.Enum.Modulo.Financeiro, Log.Enum.Telas.Financeiro_Configuracao_Contas_Receber, Log.Enum.Acao_INTERMEDIARIO.Configuracao_Contas_Receber_Alterado, "Alterou as configurações")

            ' Restarts tracking from the values just saved.
            _DChecker.Start()

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            Dim Objeto_Focar As Control = B_Gravar

            ' Maps the missing field's name to its page: it switches the slider to the cheque and
            ' card page, shows the message on the fee search field and focuses it after the
            ' dialog. Otherwise focus goes to B_Gravar.
            Select Case ex.Nome_Campo
                Case "Plano de Contas - Taxa Adm."
                    Me.Slider_Menu.Seleciona_UserControl(Of UC_Financeiro_Manutencao_Receber_Configuracao_Cheque_Cartao)(Nothing, Nothing)

                    Me.UC_Cheques_Cartao.Busca_Taxa.Mensagem_Erro = ex.Message
                    Objeto_Focar = Me.UC_Cheques_Cartao.Busca_Taxa

            End Select

            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Objeto_Focar, Nothing, "", TextAlignment.Center, False, True, False)

            ' Tells the save button that the save failed.
            e.Ocorreu_Erro = True
        Catch ex As Exception
            ' Any other failure shows the message without a specific field to focus.
            Dialogo.Exibir(Me.Grid_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)

            e.Ocorreu_Erro = True
        End Try
    End Sub

    Private Sub Tela_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set up front and cleared in Case Else, so only F2 and Escape are consumed.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                ' F2 does nothing unless the button is enabled, meaning there are pending changes.
                If Me.B_Gravar.IsEnabled Then
                    Me.B_Gravar.Focus()
                    Me.B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                ' Escape takes the same confirmation path as the back button.
                Me.B_Voltar_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub
End Class
