' A WPF user control for recording a phone-call or collector-visit step of a collection, opened
' from Tela_Cobranca_Manutencao. The constructor reads the selected step's type from the parent's
' controller, and that type decides which detail Controlador_Tela returns and which detail is
' cleared. Confirming awaits the detail's Confirmar_Passo, queries the contract web service behind
' a spinner, checks the contract and sends the boleto e-mail. Extension, skip, discount and
' suspension open child screens instead. Successful paths end in Voltar_Apos_Sucesso, which
' refreshes the parent's account list and hides this control.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Funcoes

Public Class UC_Passo_Ligacao_Visita
    Implements INotifyPropertyChanged
#Region "Declaracoes"
    ''' <summary>
    ''' One spinner instance, shown by Insere_Espera_Circular and hidden by Oculta_Espera_Circular
    ''' around the web service call, is reused on each confirmation.
    ''' </summary>
    Private _Espera_Circular As New Espera_Circular
    Private Tela_Pai As Tela_Cobranca_Manutencao
    Private _Tipo As Enumerador.Financeiro.Passos_Cobranca
    Private _Texto_Gravar As String = "Confirmar"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region "Propriedades"
    Public Property Texto_Gravar As String
        Get
            Return _Texto_Gravar
        End Get
        Set(value As String)
            ' Raising PropertyChanged on set lets bindings to this caption pick up the new text.
            _Texto_Gravar = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Texto_Gravar"))
        End Set
    End Property

    ''' <summary>
    ''' Any step type other than Ligacao_Telefonica, not just Visita, uses the visit detail. It needs Tela_Pai
    ''' and _Tipo, which the constructor sets first.
    ''' </summary>
    Public ReadOnly Property Controlador_Tela As Classe_Cobranca_Manutencao_Passo_Ligacao_Visita
        Get
            If _Tipo = Enumerador.Financeiro.Passos_Cobranca.Ligacao_Telefonica Then
                Return Tela_Pai.Controlador.Detalhe_Passo_Ligacao
            Else
                Return Tela_Pai.Controlador.Detalhe_Passo_Visita
            End If
        End Get
    End Property
#End Region

#Region "Construtor"
    Public Sub New(Tela_Cobranca As Tela_Cobranca_Manutencao)
        Tela_Pai = Tela_Cobranca
        ' This must run before InitializeComponent and before any read of Controlador_Tela, since
        ' that property switches on _Tipo. The parent's selected step text is parsed into the enum
        ' here.
        _Tipo = Ex_Enumeradores.Ler_Item(Of Enumerador.Financeiro.Passos_Cobranca, String)(Tela_Pai.Controlador.Passo_Selecionado.Tipo_Passo_Cobranca, False)
        InitializeComponent()

        ' A visit gets its own captions and a cleared visit detail. Every other type clears the
        ' call detail and keeps the captions from the markup.
        If _Tipo = Enumerador.Financeiro.Passos_Cobranca.Visita Then
            Cab_Nome.Text = "Visita do Cobrador"
            Label_Ligacao_Visita.Text = "Quem visitou"
            Texto_Gravar = "Confirmar"
            Tela_Pai.Controlador.Detalhe_Passo_Visita.Limpar_Dados()
        Else
            Tela_Pai.Controlador.Detalhe_Passo_Ligacao.Limpar_Dados()
        End If
        ' Tells bindings to re-read Controlador_Tela now that _Tipo is set and the detail has been
        ' cleared.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Controlador_Tela"))
    End Sub
#End Region

#Region "Metodos"
#Region "Espera Circular"
    Private Sub Insere_Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub Oculta_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Callback, False, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Takes the step on the accounts chosen with the history typed, then confirms it with the contract web service;
    ''' a refusal of the service is shown before the screen closes.
    ''' </summary>
    Private Async Sub Confirmar_Passo_Ligacao_Visita()
        Try
            ' If recording the step throws, the message is shown with focus returning to the
            ' confirm button. Nothing else runs, so no web service call or e-mail follows.
            Await Controlador_Tela.Confirmar_Passo()
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, Retorno_Foco:=B_Confirmar_Passo_Ligacao_Visita)
            Exit Sub
        End Try

        Dim _Controle As New Classe_Controle_Contas
        Dim _Contratos As New List(Of String)

        ' Only the current contract is sent to the web service.
        _Contratos.Add(Controlador_Tela.Contrato)

        If _Contratos.Count > 0 Then
            Insere_Espera_Circular()
            Try
                ' Runs the web service query off the UI thread. A failure here only warns and
                ' still leaves the screen, since the step was already recorded above.
                Dim _Retorno As List(Of S9_Sync_Classes.Estrutura_Dados_Tabela_Contas_Receber) = Await Thread_Executa_Processo(AddressOf _Controle.Pesquisar_Dados_Do_WEB_Service, _Contratos)
            Catch ex As Exception
                S9_Mensagens.Mensagem_Aviso(ex.Message, 250, 50)
                Voltar_Apos_Sucesso()
                Exit Sub
            Finally
                ' Runs on both paths, including after Exit Sub in the Catch, so the spinner is
                ' removed either way.
                Oculta_Espera_Circular()
            End Try
        Else
            S9_Mensagens.Mensagem_Aviso("Não existem contas selecionadas para análise", 250, 50)
            Exit Sub
        End If

        ' The boleto e-mail is sent only when the contract is confirmed. It goes to the
        ' responsible e-mail in the selected account's Dados_Razao when that is filled; otherwise
        ' the overload taking only the contract is used.
        If _Controle.Confirmar_Passo_Ligacao_Visita(Controlador_Tela.Contrato) Then
            If Not String.IsNullOrWhiteSpace(Controlador_Tela.Selecionada.Dados_Razao.Responsavel_E_Mail) Then
                S9_Funcoes.WS_E_Mail.Envia_E_Mail_Boleto(Controlador_Tela.Contrato, Controlador_Tela.Selecionada.Dados_Razao.Responsavel_E_Mail)
            Else
                S9_Funcoes.WS_E_Mail.Envia_E_Mail_Boleto(Controlador_Tela.Contrato)
            End If
            Voltar_Apos_Sucesso()
        Else
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O passo foi gravado, mas o serviço de contratos não confirmou o contrato " & Controlador_Tela.Contrato & ".",
                           Tamanho:=Tamanhos_Dialogo_Modal.Pequeno, CallBack:=Sub() Voltar_Apos_Sucesso())
        End If
    End Sub

    Private Sub Fechou_Tela_Prorrogar_Passo()
        B_Prorrogar_Passo_Ligacao_Visita.Focus()
    End Sub

    Private Sub Fechou_Tela_Pular_Passo()
        B_Pular_Passo_Ligacao_Visita.Focus()
    End Sub

    Private Sub Fechou_Tela_Suspender_Cobranca()
        B_Suspender_Cobranca.Focus()
    End Sub

    Private Sub Fechou_Tela_Desconto()
        B_Desconto.Focus()
    End Sub

    Private Sub Voltar_Apos_Sucesso()
        ' Refreshes the parent's list of accounts in collection before hiding, so the recorded
        ' step shows there. Focus goes to the parent's B_Avancar once the hide animation calls
        ' back.
        Tela_Pai.Controlador.Pesquisar_Contas_Em_Cobranca()
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.B_Avancar.Focus(), False, Nothing)
    End Sub

#End Region

#Region "Eventos"
    Private Sub B_Confirmar_Passo_Ligacao_Visita_Click() Handles B_Confirmar_Passo_Ligacao_Visita.Click
        Confirmar_Passo_Ligacao_Visita()
    End Sub

    Private Sub B_Voltar_Passo_Ligacao_Visita_Click() Handles B_Voltar_Passo_Ligacao_Visita.Click
        ' Leaves without refreshing the parent's list, unlike Voltar_Apos_Sucesso.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Me.Tela_Pai.B_Avancar.Focus(), False, Nothing)
    End Sub

    Private Sub UC_Passo_Ligacao_Visita_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F2 and Escape stay handled even when their button is disabled, so they are consumed
        ' without action. Any other key is set unhandled and keeps routing.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Confirmar_Passo_Ligacao_Visita.IsEnabled Then
                    B_Confirmar_Passo_Ligacao_Visita_Click()
                End If
            Case Key.Escape
                If B_Voltar_Passo_Ligacao_Visita.IsEnabled Then
                    B_Voltar_Passo_Ligacao_Visita_Click()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub UC_Passo_Ligacao_Visita_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' A Static local in an instance method is kept per instance, so focus moves forward only
        ' on this control's first Loaded, not when it is loaded again.
        Static Carregada As Boolean = False

        If Carregada Then Exit Sub

        Carregada = True

        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    Private Sub B_Prorrogar_Passo_Ligacao_Visita_Click() Handles B_Prorrogar_Passo_Ligacao_Visita.Click
        Dim Prorrogar_Passo As New UC_Passo_Prorrogar_Passo
        ' Sucesso leaves this screen just as a confirmation does, and Fechou_Tela returns focus to
        ' the button that opened the child screen. The skip and discount handlers below use the
        ' same wiring.
        AddHandler Prorrogar_Passo.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler Prorrogar_Passo.Fechou_Tela, AddressOf Fechou_Tela_Prorrogar_Passo

        ' Shown over the parent's Tela_Raiz, whereas the skip and discount screens use this
        ' control's Tela_Raiz.
        Modulo_Animacoes.Exibir_Tela(Prorrogar_Passo, Tela_Pai.Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Pular_Passo_Ligacao_Visita_Click() Handles B_Pular_Passo_Ligacao_Visita.Click
        Dim Pular_Passo As New UC_Passo_Pular_Passo
        AddHandler Pular_Passo.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler Pular_Passo.Fechou_Tela, AddressOf Fechou_Tela_Pular_Passo

        Modulo_Animacoes.Exibir_Tela(Pular_Passo, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Desconto_Click() Handles B_Desconto.Click
        Dim Desconto As New UC_Passo_Ligacao_Desconto
        AddHandler Desconto.Sucesso, AddressOf Voltar_Apos_Sucesso
        AddHandler Desconto.Fechou_Tela, AddressOf Fechou_Tela_Desconto

        Modulo_Animacoes.Exibir_Tela(Desconto, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub B_Suspender_Cobranca_Click() Handles B_Suspender_Cobranca.Click
        ' The parent builds the suspension dialog and receives Voltar_Apos_Sucesso and
        ' Fechou_Tela_Suspender_Cobranca as its callbacks.
        Tela_Pai.Insere_Dialogo_Suspender_Cobranca(Me.Tela_Em_Si, AddressOf Voltar_Apos_Sucesso, AddressOf Fechou_Tela_Suspender_Cobranca)
    End Sub
#End Region
End Class
