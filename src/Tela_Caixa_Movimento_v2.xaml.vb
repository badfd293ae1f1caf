' Implements the screen where a cash-register movement is entered across slider tabs for cash,
' voucher, debit, credit and convenio cards, cheques, pre-dated cheques and installments, all
' bound to one lazily created controller that serves as the DataContext. A DirtyChecker watches
' the root container and enables the confirm button only while something has changed. Confirming
' runs a permission check and starts the confirmation balloon, whose Verifica_Sucesso event
' launches Efetivar_Movimentacao. That method detaches two grids, awaits the controller, writes a
' log, shows the result dialog and eventually resets the screen through Limpa_Tela, which ends by
' showing the start control again.
Option Explicit On
Option Infer Off

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

''' <summary>
''' Interação lógica para Tela_Caixa_Movimento_v2.xam
''' </summary>
Partial Public Class Tela_Caixa_Movimento_v2
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
#Region " Atributos, Construtor e Propriedades "

#Region " Atributos e Construtor "

    ''' <summary>
    ''' Origin tag for this screen, exposed through Tela_Enum and passed to the help lookup when F1
    ''' is pressed.
    ''' </summary>
    Private _Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs = S9_Ambiente.Enumerador.Tela_Origem_Logs.Caixa_Movimento_v2

    ''' <summary>
    ''' Replaced with a new instance every time Exibir_UserControl_Inicio runs, so it only refers to
    ''' the most recently shown start control.
    ''' </summary>
    Private WithEvents _UC_Inicio As UC_Caixa_Movimento_Inicio_v2

    ''' <summary>
    ''' Backing field for Controlador; it stays Nothing until the property is first read.
    ''' </summary>
    Private _Controlador As Classe_Movimento_Caixa_v2

    Sub New()
        InitializeComponent()
        ' Reading Controlador here creates the controller, so XAML bindings resolve against it
        ' from the start.
        Me.DataContext = Me.Controlador

        ' Created after InitializeComponent because Tela_Raiz must already exist to be used as the
        ' watched container.
        Me._DChecker = New DirtyChecker
        Me._DChecker.Container = Me.Tela_Raiz
        ' Start is called again in Limpa_Tela and after a successful movement, so the confirm
        ' button's enabled state follows changes made since the latest call.
        Me._DChecker.Start()

    End Sub

#End Region

#Region " Propriedades "

    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs
        Get
            Return Me._Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' Lazy getter: the first read calls Instanciar_Controlador and every later read returns the
    ''' same instance until the screen is discarded.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Movimento_Caixa_v2
        Get
            If Me._Controlador Is Nothing Then
                Me._Controlador = Me.Instanciar_Controlador
            End If
            Return Me._Controlador
        End Get
    End Property

    ''' <summary>
    ''' Each UC_ property casts the user control held by its slider tab, so CType throws
    ''' InvalidCastException if the tab holds a different control type.
    ''' </summary>
    Public ReadOnly Property UC_Dinheiro As UC_Caixa_Movimento_Dinheiro_v2
        Get
            Return CType(Me.Aba_Dinheiro.UserControl, UC_Caixa_Movimento_Dinheiro_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Vale As UC_Caixa_Movimento_Vale_v2
        Get
            Return CType(Me.Aba_Vale.UserControl, UC_Caixa_Movimento_Vale_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Cartao_Debito As UC_Caixa_Movimento_Cartao_Debito_v2
        Get
            Return CType(Me.Aba_Cartao_Debito.UserControl, UC_Caixa_Movimento_Cartao_Debito_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Cartao_Credito As UC_Caixa_Movimento_Cartao_Credito_v2
        Get
            Return CType(Me.Aba_Cartao_Credito.UserControl, UC_Caixa_Movimento_Cartao_Credito_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Cartao_Convenio As UC_Caixa_Movimento_Cartao_Convenio_v2
        Get
            Return CType(Me.Aba_Cartao_Convenio.UserControl, UC_Caixa_Movimento_Cartao_Convenio_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Cheque As UC_Caixa_Movimento_Cheque_v2
        Get
            Return CType(Me.Aba_Cheque_A_Vista.UserControl, UC_Caixa_Movimento_Cheque_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Cheque_Pre As UC_Caixa_Movimento_Cheque_Pre_v2
        Get
            Return CType(Me.Aba_Cheque_Pre.UserControl, UC_Caixa_Movimento_Cheque_Pre_v2)
        End Get
    End Property

    Public ReadOnly Property UC_Parcelamento As UC_Caixa_Movimento_Parcelamento_v2
        Get
            Return CType(Me.Aba_Parcelamento.UserControl, UC_Caixa_Movimento_Parcelamento_v2)
        End Get
    End Property

#Region " Dirty Checker "

    ''' <summary>
    ''' Declared WithEvents so that _DChecker_DirtyChanged receives DirtyChanged and toggles the
    ''' confirm button.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker
    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return Me._DChecker
        End Get
    End Property

#End Region

#End Region

#End Region

#Region " Métodos "

    ''' <summary>
    ''' Overridable, so a derived screen can supply its own controller; it is only reached through
    ''' the Controlador getter.
    ''' </summary>
    Protected Overridable Function Instanciar_Controlador() As Classe_Movimento_Caixa_v2
        Return New Classe_Movimento_Caixa_v2
    End Function

    ''' <summary>
    ''' Resets in a fixed order: restart change tracking, go back to the first tab, clear validation
    ''' messages and reset controller values, then show the start overlay last, as the comment below
    ''' requires.
    ''' </summary>
    Private Sub Limpa_Tela()

        Me._DChecker.Start()

        Me.Slider_Menu.SelectedIndex = 0

        Funcoes.Limpa_Mensagens_Erro(Me)

        Me.Controlador.Limpar_Valores()

        ' Deixar por último:
        Me.Exibir_UserControl_Inicio()

    End Sub

    Private Sub Exibir_UserControl_Inicio()

        ' A fresh start control is built on every call instead of reusing the previous one.
        Me._UC_Inicio = New UC_Caixa_Movimento_Inicio_v2

        'nova confiracao para animacao
        Modulo_Animacoes.Exibir_Tela(_UC_Inicio, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Async Sub, so callers such as the balloon handler continue immediately and never wait for
    ''' the outcome.
    ''' </summary>
    Private Async Sub Efetivar_Movimentacao()

        Espera_Circular.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si)
        Espera_Circular.Mensagem_Esperar = "Aguarde.." + Environment.NewLine + "Lançando movimentação..."

        ' Both paid-accounts grids are detached before the controller works and reattached on
        ' either outcome: after the success dialog closes, or directly in the failure branch.
        Me.Remover_ItemsSource_DataGrids()

        ' The result decides the branch; True means the movement was recorded.
        Dim res As Boolean = Await Me.Controlador.Efetivar_Movimentacao()

        Espera_Circular.Ocultar()

        If res Then

            ' Blocks the UI thread for half a second after the spinner is hidden and before the
            ' log is written.
            System.Threading.Thread.Sleep(500)

            ' Must run before Limpa_Tela, because it reads controller values that Limpar_Valores
            ' resets.
            Me.Gera_Log_Movimentacao()

            ' The screen is cleared and the grids rebound only when the user closes the success
            ' dialog, while the balloon shows success at once.
            Dim ShowMovementSuccessDialog As Action = Sub()
                                                          Dim Dialogo_Sucesso As New Dialogo(Me.Tela_Raiz, Me.Tela_Em_Si, _
                                                                        "Atenção", _
                                                                        "Movimentação concluída.", _
                                                                        Nothing, Nothing, False, "", _
                                                                        Tamanhos_Dialogo_Modal.Medium, Nothing, Nothing, False, "", True, False)
                                                          AddHandler Dialogo_Sucesso.Dialogo_Concluido, Sub(d As Dialogo, args As Dialogo_Concluido_EventArgs)
                                                                                                            Me.Limpa_Tela()
                                                                                                            Me.Adicionar_ItemsSource_DataGrids()
                                                                                                        End Sub
                                                          Me.Balao_Confirmar_Mov.Exibir_Sucesso()
                                                      End Sub
            ShowMovementSuccessDialog()

            ' Runs while the dialog is still open; Limpa_Tela calls Start again once it is closed.
            Me._DChecker.Start()
        Else

            ' On failure the entered values stay in the controller, and the dialog is given a
            ' callback that returns the slider to the cash tab with the confirm button as focus
            ' target.
            Dim SliderTab As JaltaRioControls.JaltaRioSliderItem = Me.Aba_Dinheiro
            Dim Message As String = "Falha ao lançar a Movimentação do Caixa."
            Dim FocusTarget As Control = Me.B_Confirmar_Mov

            Dim ShowFailureDialog As Action = Sub()
                                                  Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, _
                                                                 "Atenção", _
                                                                 Message, _
                                                                 Nothing, Nothing, False, "", _
                                                                 Tamanhos_Dialogo_Modal.Medium, Nothing, FocusTarget, _
                                                                 Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(SliderTab.UserControl, FocusTarget), _
                                                                 "", TextAlignment.Center, False, True, False)
                                                  ' Grids are rebound immediately here, because no
                                                  ' clearing takes place on failure.
                                                  Me.Adicionar_ItemsSource_DataGrids()
                                                  Me.Balao_Confirmar_Mov.Exibir_Falha()
                                              End Sub
            ShowFailureDialog()

        End If

    End Sub

    ''' <summary>
    ''' Replaces the list bindings with empty-path bindings, so the grids no longer follow the
    ''' controller lists while the movement is being posted.
    ''' </summary>
    Private Sub Remover_ItemsSource_DataGrids()
        Me.UC_Dinheiro.DataGrid_Contas_Pagas.SetBinding(ItemsControl.ItemsSourceProperty, "")
        Me.UC_Vale.DataGrid_Contas_Pagas.SetBinding(ItemsControl.ItemsSourceProperty, "")
    End Sub

    Private Sub Adicionar_ItemsSource_DataGrids()
        ' These paths must match property names on the grids' data context; only the cash and
        ' voucher grids are detached and reattached.
        Me.UC_Dinheiro.DataGrid_Contas_Pagas.SetBinding(ItemsControl.ItemsSourceProperty, "Controlador_Aba_Dinheiro.Controlador_Financeiro_Conta.Lista")
        Me.UC_Vale.DataGrid_Contas_Pagas.SetBinding(ItemsControl.ItemsSourceProperty, "Controlador_Aba_Vale.Controlador_Financeiro_Conta.Lista")
    End Sub

#End Region

#Region " Eventos "

    Private Sub _DChecker_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The confirm button is enabled exactly while the checker reports unsaved changes.
        Me.B_Confirmar_Mov.IsEnabled = e.Dirty
    End Sub

    Private Sub Tela_Caixa_Movimento_v2_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and reset in the final Else, so only F1, F2 and Escape are
        ' consumed.
        e.Handled = True

        If e.Key = Key.F1 Then ' Ajuda
            Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

        ElseIf e.Key = Key.F2 Then ' Confirmar Movimentação
            ' F2 follows the same path as a click, but only while the button is enabled; disabling
            ' it first stops a second F2 from starting another posting.
            If Me.B_Confirmar_Mov.IsEnabled Then
                Me.B_Confirmar_Mov.Focus()
                Me.B_Confirmar_Mov.IsEnabled = False
                Me.B_Confirmar_Mov_Click()
            End If

        ElseIf e.Key = Key.Escape Then ' Cancelar
            ' Escape runs the same confirmation as the cancel button, and only while that button
            ' is enabled.
            If Me.B_Cancelar_Mov.IsEnabled Then
                Me.B_Cancelar_Mov.Focus()
                Me.B_Cancelar_Mov_Click()
            End If

        Else
            e.Handled = False
        End If
    End Sub

    Private Sub Tela_Caixa_Movimento_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method is kept per instance, so the start overlay appears
        ' only on the first Loaded event and later Loaded events are ignored.
        Static Executado As Boolean = False
        If Executado Then Exit Sub
        Executado = True

        Me.Exibir_UserControl_Inicio()

        ' Verifica se está em ambiente fiscal
        If Ambiente.Fiscal.Geral.Executando_Fiscal Then
            ' In fiscal mode the dock/undock control is hidden.
            Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

    End Sub

    Private Sub Balao_Confirmar_Mov_Verifica_Sucesso(sender As Object, e As JaltaRioControls.JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Confirmar_Mov.Verifica_Sucesso
        ' Balloon animations are cancelled, and the posting is started without being awaited.
        e.Cancelar_Animacoes = True
        Me.Efetivar_Movimentacao()
    End Sub

    Private Sub B_Cancelar_Mov_Click() Handles B_Cancelar_Mov.Click

        ' If the user declines to discard the pending movement, the screen is left as it is.
        If Not Me._DChecker.Confirma_Cancelar_Alteracoes(Me.B_Confirmar_Mov, _
                                                         "A movimentação do caixa ainda não foi confirmada. Deseja sair assim mesmo?", False) Then Exit Sub

        Me.Limpa_Tela()

    End Sub

    ''' <summary>
    ''' Clicks are wired through Handles, and the method is also called directly from the F2 key
    ''' handler.
    ''' </summary>
    Private Sub B_Confirmar_Mov_Click() Handles B_Confirmar_Mov.Click
        ' Desativa a opção de click imediato para que não haja mais que um lançamento sendo efetuado.
        Me.B_Confirmar_Mov.IsEnabled = False

        ' If the permission check for confirming "Movimentacao_Caixa" fails, the method exits
        ' here, the balloon never starts and the button stays disabled.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, _
                                               "Movimentacao_Caixa", Classe_Segurancas.Tipo_Funcao.Confirmar, _
                                               Me.B_Confirmar_Mov, "", True) Then Exit Sub

        ' Posting does not start here; it starts in Balao_Confirmar_Mov_Verifica_Sucesso.
        Me.Balao_Confirmar_Mov.Iniciar()

    End Sub

    ''' <summary>
    ''' Builds one description string from the controller state and writes a single log entry,
    ''' adding a section for each payment type only when it has an amount.
    ''' </summary>
    Private Sub Gera_Log_Movimentacao()

        ' Every entry starts with the cash register key value and the movement description.
        Dim Log_Caixa_Descricao As String = "Movimentação do Caixa " & Me.Controlador.Detalhe_Caixa.Valor_Chave & _
            ". Descrição: " & Me.Controlador.Descricao & ". "


        ' Cash uses a nonzero test and is multiplied by the factor Ler_Adicional reads for the
        ' chosen action; with Valor 50 and a factor of -1 the text would be "Dinheiro: -50. ".
        If Me.Controlador.Controlador_Aba_Dinheiro.Valor <> 0 Then
            Log_Caixa_Descricao &= "Dinheiro: " & _
                (Me.Controlador.Controlador_Aba_Dinheiro.Valor * Ex_Enumeradores.Ler_Adicional(Me.Controlador.Controlador_Aba_Dinheiro.Acao)).ToString _
                & ". "
        End If

        ' CHEQUES A VISTA
        If Me.Controlador.Controlador_Aba_Cheque.Valor_Adicionar > 0 Then
            ' Additions log the rounded total, then every item in the tab's account list with its
            ' number and base value.
            Log_Caixa_Descricao &= "Adicionado(s) Cheque(s): " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cheque.Valor_Adicionar, 2) & ". "

            For Each cheque As Financeiro_Contas In Me.Controlador.Controlador_Aba_Cheque.Controlador_Financeiro_Conta.Lista
                Log_Caixa_Descricao &= "Cheque nº " & cheque.Cheque_Numero & " Valor " & Math.Round(cheque.Valor_Base, 2) & _
                    ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cheque.Valor_Remover > 0 Then
            Log_Caixa_Descricao &= "Retirados(s) Cheque(s): " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cheque.Valor_Remover, 2) & ". "

            ' Removals are listed from Parcelas_Remover rather than from the account list.
            For Each cheque_rem As IFinanceiro_Contas In Me.Controlador.Controlador_Aba_Cheque.Parcelas_Remover
                Log_Caixa_Descricao &= "Cheque nº " & cheque_rem.Cheque_Numero & " Valor " & Math.Round(cheque_rem.Valor_Base, 2) & _
                    ". "
            Next
        End If

        ' CHEQUES PRÉ
        If Me.Controlador.Controlador_Aba_Cheque_Pre.Valor_Adicionar > 0 Then
            Log_Caixa_Descricao &= "Adicionado(s) Cheque(s) Pré: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cheque_Pre.Valor_Adicionar, 2) & ". "

            For Each cheque As Financeiro_Contas In Me.Controlador.Controlador_Aba_Cheque_Pre.Controlador_Financeiro_Conta.Lista
                Log_Caixa_Descricao &= "Cheque nº " & cheque.Cheque_Numero & " Valor " & Math.Round(cheque.Valor_Base, 2) & _
                    ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cheque_Pre.Valor_Remover > 0 Then

            Log_Caixa_Descricao &= "Retirados(s) Cheque(s) Pré: " & _
                " Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cheque_Pre.Valor_Remover, 2) & ". "

            For Each cheque_rem As IFinanceiro_Contas In Me.Controlador.Controlador_Aba_Cheque_Pre.Parcelas_Remover
                Log_Caixa_Descricao &= "Cheque nº " & cheque_rem.Cheque_Numero & " Valor " & Math.Round(cheque_rem.Valor_Base, 2) & _
                    ". "
            Next
        End If


        ' Card sections also log the card administrator code before each card number.
        If Me.Controlador.Controlador_Aba_Cartao_Debito.Valor_Adicionar > 0 Then
            Log_Caixa_Descricao &= "Adicionado(s) Cartão(ões) à vista: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Debito.Valor_Adicionar, 2) & ". "

            For Each cartao As Financeiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Debito.Controlador_Financeiro_Conta.Lista
                Log_Caixa_Descricao &= "Adm. " & cartao.Codigo_Administradoras_Cartao & _
                            " Cartão nº " & cartao.Cartao_Numero & " R$ " & Math.Round(cartao.Valor_Base, 2) & ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cartao_Debito.Valor_Remover > 0 Then
            Log_Caixa_Descricao &= "Retirado(s) Cartão(ões) à vista: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Debito.Valor_Remover, 2) & ". "

            For Each cartao_rem As IFinanceiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Debito.Parcelas_Remover
                Log_Caixa_Descricao &= "Adm. " & cartao_rem.Codigo_Administradoras_Cartao & _
                            " Cartão nº " & cartao_rem.Cartao_Numero & " R$ " & Math.Round(cartao_rem.Valor_Base, 2) & ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cartao_Credito.Valor_Adicionar > 0 Then
            Log_Caixa_Descricao &= "Adicionado(s) Cartão(ões) à prazo: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Credito.Valor_Adicionar, 2) & ". "

            For Each cartao As Financeiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Credito.Controlador_Financeiro_Conta.Lista
                ' Only credit-card entries add the due date, formatted as day/month/year.
                Log_Caixa_Descricao &= "Adm. " & cartao.Codigo_Administradoras_Cartao & _
                    " Cartão nº " & cartao.Cartao_Numero & " R$ " & Math.Round(cartao.Valor_Base, 2) & " para " & Format(cartao.Data_Vencimento, "dd/MM/yyyy") & ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cartao_Credito.Valor_Remover > 0 Then
            Log_Caixa_Descricao &= "Retirado(s) Cartão(ões) à prazo: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Credito.Valor_Remover, 2) & ". "

            For Each cartao_rem As IFinanceiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Credito.Parcelas_Remover
                Log_Caixa_Descricao &= "Adm. " & cartao_rem.Codigo_Administradoras_Cartao & _
                            " Cartão nº " & cartao_rem.Cartao_Numero & " R$ " & Math.Round(cartao_rem.Valor_Base, 2) & " para " & Format(cartao_rem.Data_Vencimento, "dd/MM/yyyy") & ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cartao_Convenio.Valor_Adicionar > 0 Then
            Log_Caixa_Descricao &= "Adicionado Cartão(ões) Convênio: " & _
                    "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Convenio.Valor_Adicionar, 2) & ". "

            For Each cartao As Financeiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Convenio.Controlador_Financeiro_Conta.Lista
                Log_Caixa_Descricao &= "Adm. " & cartao.Codigo_Administradoras_Cartao & _
                        " Cartão nº " & cartao.Cartao_Numero & " R$ " & Math.Round(cartao.Valor_Base, 2) & ". "
            Next
        End If

        If Me.Controlador.Controlador_Aba_Cartao_Convenio.Valor_Remover > 0 Then
            Log_Caixa_Descricao &= "Retirado(s) Cartão(ões) Convênio: " & _
                "Total: " & Math.Round(Me.Controlador.Controlador_Aba_Cartao_Convenio.Valor_Remover, 2) & ". "

            For Each cartao_rem As IFinanceiro_Contas In Me.Controlador.Controlador_Aba_Cartao_Convenio.Parcelas_Remover
                Log_Caixa_Descricao &= "Adm. " & cartao_rem.Codigo_Administradoras_Cartao & _
                            " Cartão nº " & cartao_rem.Cartao_Numero & " R$ " & Math.Round(cartao_rem.Valor_Base, 2) & ". "
            Next
        End If

        ' Voucher works like cash, but the signed value is also rounded to two decimals.
        If Me.Controlador.Controlador_Aba_Vale.Valor <> 0 Then
            Log_Caixa_Descricao &= "Vale: " & Math.Round(Me.Controlador.Controlador_Aba_Vale.Valor * Ex_Enumeradores.Ler_Adicional(Me.Controlador.Controlador_Aba_Vale.Acao), 2) & ". "
        End If

        If Me.Controlador.Zerar_Aba_Parcelamento Then
            ' The rounded sum of the three installment balances is appended right after the text,
            ' with no separator.
            Log_Caixa_Descricao &= "Zerado parcelamento." & Math.Round( _
            Me.Controlador.Saldo_em_Caixa_Parcelado.Parcelamento_Boleto + Me.Controlador.Saldo_em_Caixa_Parcelado.Parcelamento_Carne + Me.Controlador.Saldo_em_Caixa_Parcelado.Parcelamento_Carteira, 2)
        End If

        ' Writes the finished text as one entry, using fixed numeric arguments.
        Util.Log.Log.Escrever(4, 231, 0, Log_Caixa_Descricao)

    End Sub

#End Region

End Class
