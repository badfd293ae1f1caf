' Settings panel bound to a purchase order controller, where a dirty checker on Grid_Host enables
' the save button only while edits are pending. F2 saves and Escape goes back, reusing the same
' checks as the buttons. Saving calls the controller's Salvar_Configuracoes, restarts change
' tracking and writes a log entry. Going back asks for confirmation if changes exist, discards
' them through the controller, animates the panel out and returns focus to the control given to
' the constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports JaltaRioControls

Public Class UC_Encomenda_Pedido_Compra_Configuracoes
    Inherits UserControl


#Region " Variáveis "

    ''' <summary>
    ''' Its DirtyChanged event drives whether B_Gravar is enabled.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker()
    Public Property Controlador As Classe_Movimento_Encomendas_Pedido_Compra
    ''' <summary>
    ''' _Container is passed as the host grid for the operation search popup.
    ''' </summary>
    Private _Container, _Container_Desabilitar As Grid
    ''' <summary>
    ''' Receives focus once the panel has been hidden.
    ''' </summary>
    Private _Retorno_Foco As Control

#End Region

#Region " Construtor "

    Public Sub New(Controlador_Encomenda_Pedido As Classe_Movimento_Encomendas_Pedido_Compra, ByVal Container As Grid, ByVal Container_Desabilitar As Grid, ByVal Retorno_Foco As Control)

        InitializeComponent()

        Controlador = Controlador_Encomenda_Pedido
        _Container = Container
        _Container_Desabilitar = Container_Desabilitar
        _Retorno_Foco = Retorno_Foco
        Me.DataContext = Controlador

    End Sub

#End Region

#Region " Métodos "

    Private Sub UC_Encomenda_Pedido_Compra_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps change tracking from being restarted if Loaded fires again for this
        ' instance.
        Static jaCarregou As Boolean = False
        If jaCarregou Then Return
        jaCarregou = True

        _DChecker.Container = Me.Grid_Host
        _DChecker.Start()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Saving is possible only while there are unsaved changes.
        Me.B_Gravar.IsEnabled = e.Dirty

    End Sub

    Private Sub Text_Operacao_1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao.Clicou_Lupa

        Controlador.Controlador_Configuracoes.Detalhe_Operacao.Selecionar(_Container, Tela_Em_Si, "Operações de Entrada - Busca", Me.Operacao, Nothing, Me.Operacao.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Nothing, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Stops here when the user chooses to stay on the panel.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Me.B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        ' Pending edits are discarded before the panel hides, so the controller keeps no
        ' half-edited state.
        Me.Controlador.Controlador_Configuracoes.Cancela_Alteracoes()
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

    Private Sub UC_Encomenda_Pedido_Compra_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Keys count as handled by default, and Case Else clears this so other keys keep
        ' propagating.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                ' F2 does nothing while there is nothing to save.
                If Not Me.B_Gravar.IsEnabled Then Exit Sub

                Me.B_Gravar.Focus()
                Me.B_Gravar.Gravar(False)

            Case Key.Escape

                If Not Me.B_Voltar.IsEnabled Then Exit Sub

                Me.B_Voltar.Focus()
                ' Escape runs the same confirmation and cancel path as the button.
                Me.B_Voltar_Click()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        Try

            Controlador.Controlador_Configuracoes.Salvar_Configuracoes(False)
            ' Tracking restarts after a successful save, so later edits are measured against the
            ' saved values.
            _DChecker.Start()

            'Log
            Dim Log_ As String = "Alterou a configuração "
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimentos, S9_Classe_Dados.Util.Log.[Enum].Telas.Pedido_de_Compra_Configurações, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Alterar, Log_)

        Catch ex As Exception
            ' Flags the failure on the event args and shows the error, with focus going back to
            ' B_Gravar.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)
        End Try

    End Sub

#End Region

End Class
