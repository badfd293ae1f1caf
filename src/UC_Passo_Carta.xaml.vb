' A WPF user control for the letter step of a collection maintenance screen. It reads its step
' data through the parent screen's controller. Confirming, with or without sending the letter,
' runs asynchronously behind a spinner overlay. Skip, extend and suspend open sub-screens or a
' dialog of their own. A success from any of these paths refreshes the parent's accounts under
' collection, hides this control and focuses the parent's advance button. Closing a sub-screen
' returns focus to the button that opened it.
Imports System.ComponentModel
Imports System.Data.Entity.Core
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classes.Classe_Cobranca_Manutencao_Passo_Basico
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Dialogo

Public Class UC_Passo_Carta

#Region "Atributos"

    Dim _Espera_Circular As New Espera_Circular
    Dim _Tela_Pai As Tela_Cobranca_Manutencao

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Resolved through the parent on every read, so it reflects the parent controller's current
    ''' letter-step detail. It needs _Tela_Pai, which only the constructor sets.
    ''' </summary>
    Public ReadOnly Property Controlador As Classe_Cobranca_Manutencao_Passo_Carta
        Get
            Return _Tela_Pai.Controlador.Detalhe_Passo_Imprimir_Carta
        End Get
    End Property

    Private WithEvents _Dialogo_Confirmar_Sem_Impressao As Dialogo

#End Region


    Sub New(Tela_Cobranca As Tela_Cobranca_Manutencao, Optional Formal As Boolean = False)
        MyBase.New()
        InitializeComponent()
        _Tela_Pai = Tela_Cobranca
        ' This runs after InitializeComponent because Cab_Nome exists only after that call. The
        ' header text gets " Registrada" or " Informal" appended.
        If Formal Then
            Cab_Nome.Text += " Registrada"
        Else
            Cab_Nome.Text += " Informal"
        End If
    End Sub


    Private Sub Insere_Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(
            Elemento:=_Espera_Circular,
            Mostrar_Em:=Tela_Raiz,
            Oculta_Quando:=Tela_Em_Si,
            Overlay:=True)
    End Sub

    Private Sub Oculta_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(Elemento:=_Espera_Circular, Remover_Elemento:=False, Callback:=Callback)
    End Sub
    ''' <summary>
    ''' This is the shared success path for confirmation, skip, extend and suspend. It refreshes the
    ''' parent's account list before this control starts hiding.
    ''' </summary>
    Private Sub Voltar_Apos_Sucesso()
        _Tela_Pai.Controlador.Pesquisar_Contas_Em_Cobranca()
        Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=Sub() _Tela_Pai.B_Avancar.Focus())
    End Sub

    Private Sub Fechou_Tela_Pular_Passo()
        B_Pular_Passo_Carta.Focus()
    End Sub

    Private Sub Fechou_Tela_Suspender_Cobranca()
        B_Suspender_Cobranca_Carta.Focus()
    End Sub

    Private Sub Fechou_Tela_Prorrogar_Passo()
        B_Prorrogar_Passo_Carta.Focus()
    End Sub

    ''' <summary>
    ''' Async Sub, so callers such as the click handlers return at once and never see its
    ''' exceptions. All errors are handled here.
    ''' </summary>
    <DebuggerStepThrough()>
    Private Async Sub Confirmar(Mostrar_Carta As Boolean)
        Dim Controle As Control = Me
        Try
            Insere_Espera_Circular()
            ' Executar_Passo returning False only removes the spinner and leaves the control open
            ' for another attempt.
            If Await Controlador.Executar_Passo(Mostrar_Carta) Then
                Voltar_Apos_Sucesso()
            Else
                Oculta_Espera_Circular()
            End If
        Catch ex As ObjectDisposedException

        Catch ex As Campo_Obrigatorio_Branco
            ' For a blank required field, the message dialog focuses the offending control taken
            ' from the exception. Any other exception focuses this control. The message appears
            ' only after the spinner has finished hiding, through the callback.
            Controle = ex.Obj
            Oculta_Espera_Circular(Sub() Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Ponto_Exclamacao:=True, Elemento_Foco:=Controle))
        Catch ex As Exception
            Oculta_Espera_Circular(Sub() Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Ponto_Exclamacao:=True, Elemento_Foco:=Controle))
        End Try
    End Sub

    Private Sub B_Prorrogar_Passo_Carta_Click() Handles B_Prorrogar_Passo_Carta.Click
        ' The sub-screen reports back through two events. Sucesso runs the common success path,
        ' and Fechou_Tela refocuses the extend button.
        Dim Tela = New UC_Passo_Prorrogar_Passo
        AddHandler Tela.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler Tela.Fechou_Tela, AddressOf Fechou_Tela_Prorrogar_Passo
        Modulo_Animacoes.Exibir_Tela(Tela, _Tela_Pai.Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Pular_Passo_Carta_Click() Handles B_Pular_Passo_Carta.Click
        Dim Tela = New UC_Passo_Pular_Passo
        AddHandler Tela.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler Tela.Fechou_Tela, AddressOf Fechou_Tela_Pular_Passo
        Modulo_Animacoes.Exibir_Tela(Tela, _Tela_Pai.Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Suspender_Cobranca_Carta_Click() Handles B_Suspender_Cobranca_Carta.Click
        ' The suspension dialog is built by the parent, which receives the success and close
        ' handlers to call.
        _Tela_Pai.Insere_Dialogo_Suspender_Cobranca(Tela_Em_Si, AddressOf Voltar_Apos_Sucesso, AddressOf Fechou_Tela_Suspender_Cobranca)
    End Sub

    Private Sub B_Maximizar_Text_Click(sender As Object, e As RoutedEventArgs) Handles B_Maximizar_Text.Click
        Dim Tela = New UC_Passo_Carta_Maximizado(Me, _Tela_Pai.Controlador.Detalhe_Passo_Imprimir_Carta.Mensagem_Carta)
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si)
    End Sub

    Private Sub B_Confirmar_Sem_Envio_Passo_Carta_Click() Handles B_Confirmar_Sem_Envio_Passo_Carta.Click
        ' Steps that record only history are confirmed directly. Otherwise a Yes/No dialog is
        ' shown, and its answer arrives in the Dialogo_Concluido handler below through the
        ' WithEvents field.
        If Not CType(_Tela_Pai.Controlador.Detalhe_Passo_Imprimir_Carta, Classe_Cobranca_Manutencao_Passo_Basico).Gravar_Somente_Historico Then
            _Dialogo_Confirmar_Sem_Impressao = New Dialogo(_Tela_Pai.Tela_Raiz, Tela_Em_Si, "Atenção", "Deseja realmente confirmar este passo?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Elemento_Foco:=B_Voltar_Passo_Carta)
        Else
            Confirmar(False)
        End If
    End Sub

    Private Sub B_Enviar_Email_Confirmar_Passo_Carta_Click() Handles B_Enviar_Email_Confirmar_Passo_Carta.Click
        Confirmar(True)
    End Sub

    Private Sub B_Voltar_Passo_Carta_Click() Handles B_Voltar_Passo_Carta.Click
        Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=Sub() _Tela_Pai.B_Avancar.Focus())
    End Sub

    Private Sub _Dialogo_Confirmar_Sem_Impressao_Dialogo_Concluido(Dialogo As Dialogo, e As Dialogo_Concluido_EventArgs) Handles _Dialogo_Confirmar_Sem_Impressao.Dialogo_Concluido
        ' Only the exact text "Não" cancels; any other selected button confirms without showing
        ' the letter.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Confirmar(False)
    End Sub

    Private Sub B_Ajuda_Formatacao_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Formatacao.MouseUp
        Static _ajudaFormatacao As Ajuda_Passo_Carta_Formatacao
        ' Static locals in an instance method keep one popup per control. A new popup is created
        ' only when none exists or the previous one is closed, so repeated clicks do not stack
        ' popups.
        If _ajudaFormatacao Is Nothing OrElse _ajudaFormatacao.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaFormatacao = New Ajuda_Passo_Carta_Formatacao
            _ajudaFormatacao.Mostrar(Me, B_Ajuda_Formatacao)
        End If
    End Sub

    Private Sub B_Ajuda_Margem_Superior_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Margem_Superior.MouseUp
        Static _ajudaMargemSuperior As Ajuda_Passo_Carta_Margem_Superior
        If _ajudaMargemSuperior Is Nothing OrElse _ajudaMargemSuperior.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _ajudaMargemSuperior = New Ajuda_Passo_Carta_Margem_Superior
            _ajudaMargemSuperior.Mostrar(Me, B_Ajuda_Margem_Superior)
        End If
    End Sub

    Private Sub UC_Passo_Carta_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is set first and reset in Case Else, so only F2 and Escape are consumed. They
        ' are consumed even when their button is disabled; other keys keep routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar_Sem_Envio_Passo_Carta.IsEnabled Then
                    B_Confirmar_Sem_Envio_Passo_Carta_Click()
                End If
            Case Key.Escape
                If B_Voltar_Passo_Carta.IsEnabled Then
                    B_Voltar_Passo_Carta_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Passo_Carta_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again each time the control re-enters the visual tree. The per-instance
        ' flag makes Limpar_Dados run only on the first load.
        Static _dadosLimpos As Boolean = False
        If _dadosLimpos Then Exit Sub
        _dadosLimpos = True
        Controlador.Limpar_Dados()
    End Sub

End Class
