' Lets the operator either print the report of generated purchase orders or send them by e-mail,
' using the purchase-order controller passed to the constructor as its data context. The combo box
' picks the mode and relabels the action button. The button, or F2, runs Opcoes_Pedido_Compra,
' which either opens the report or starts Enviar_Email. Sending is a chain of steps: validation, a
' check that the first order's supplier has an address, the layout screen, a preview of the
' created e-mail, and then the controller's send, with a wait indicator shown until the controller
' raises Processo_Envio_Email_Concluido. Escape or the Back button hides the control with an
' animation and then raises Fechou_Tela.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados.Util.Log

Partial Public Class UC_Movimento_Encomenda_Pedidos_Gerados
    Inherits UserControl

    ''' <summary>
    ''' Raised from the completion callback handed to Ocultar_Tela in Button_Voltar_Click, not
    ''' directly on the click.
    ''' </summary>
    Public Event Fechou_Tela()

    ''' <summary>
    ''' Declared WithEvents so that the controller's Processo_Envio_Email_Concluido reaches the
    ''' handler below; it is assigned once, in the constructor.
    ''' </summary>
    WithEvents _Controlador_Encomendas_Entrada As Classe_Movimento_Encomendas_Pedido_Compra

    Public ReadOnly Property Controlador_Encomendas_Entrada As Classe_Movimento_Encomendas_Pedido_Compra
        Get
            Return _Controlador_Encomendas_Entrada
        End Get
    End Property

    Private _Tela_Pai As Tela_Movimento_Encomendas
    ''' <summary>
    ''' Parent screen whose Tela_Raiz hosts the dialogs and the wait indicator; Enviar_Email and the
    ''' completion handler read Tela_Pai.Tela_Raiz, so it has to be set before an e-mail is sent.
    ''' </summary>
    Public Property Tela_Pai As Tela_Movimento_Encomendas
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Movimento_Encomendas)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Wait indicator for a send in progress: it is created in the Concluiu callback inside
    ''' Enviar_Email and is hidden and cleared in the completion handler.
    ''' </summary>
    Dim _Espera_Pedido_Compras As S9_Funcoes.Espera_Circular

#Region " Construtores "

    Public Sub New(Controlador_Encomendas As Classe_Movimento_Encomendas_Pedido_Compra)

        ' Esta chamada é exigida pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Controlador_Encomendas_Entrada = Controlador_Encomendas
        ' The bindings in the markup read from the controller through this DataContext; index 0
        ' below starts the control in print mode.
        Me.DataContext = Controlador_Encomendas

        Combo_Imprimir_Enviar.SelectedIndex = 0

    End Sub

#End Region

#Region " Métodos / Funções "

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, , , , Sub() RaiseEvent Fechou_Tela())

    End Sub

    Private Sub Combo_Imprimir_Enviar_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Imprimir_Enviar.SelectionChanged

        ' Index 0 is print and index 1 is send; any other index leaves the label unchanged.
        If Combo_Imprimir_Enviar.SelectedIndex = 0 Then
            Button_Imprimir_Enviar.Content = "Imprimir"
        ElseIf Combo_Imprimir_Enviar.SelectedIndex = 1 Then
            Button_Imprimir_Enviar.Content = "Enviar"
        End If

    End Sub

    Private Sub UC_Movimento_Encomenda_Pedidos_Gerados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Loaded can fire again if the control is re-added to the visual tree; the Static flag,
        ' kept per instance, limits the initial focus to the first load.
        Static carregado As Boolean = False
        If carregado Then Exit Sub
        carregado = True

        Setar_Foco_Inicial()

    End Sub

    Private Sub Setar_Foco_Inicial()

        Combo_Imprimir_Enviar.Focus()

    End Sub

    Private Sub UC_Movimento_Encomenda_Pedidos_Gerados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front and the flag is cleared only in Case Else, so F2,
        ' Escape, F5 and F11 never bubble to parent handlers, even when the target button is
        ' disabled.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If Button_Imprimir_Enviar.IsEnabled Then
                    ' Focusing the button first mirrors a mouse click, so a text box using the
                    ' default LostFocus binding trigger pushes its value before the action reads
                    ' the controller.
                    Button_Imprimir_Enviar.Focus()
                    Button_Imprimir_Enviar_Click()
                End If
            Case Key.Escape
                If Button_Voltar.IsEnabled Then
                    Button_Voltar_Click()
                End If
            ' These keys are swallowed here and do nothing inside this control.
            Case Key.F5, Key.F11
                e.Handled = True
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub _Controlador_Encomendas_Entrada_Processo_Envio_Email_Concluido() Handles _Controlador_Encomendas_Entrada.Processo_Envio_Email_Concluido

        ' Runs when the controller reports that the send has ended: it hides the wait indicator,
        ' moves focus on in the animation's callback, and then shows the stored error, if there is
        ' one.
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(_Espera_Pedido_Compras, , , , Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)))
        ' Cleared so that the next send creates a fresh indicator.
        _Espera_Pedido_Compras = Nothing
        ' A sending that stopped says why.
        If Controlador_Encomendas_Entrada.Erro_Envio_Email IsNot Nothing Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", Controlador_Encomendas_Entrada.Erro_Envio_Email.Message, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
        End If

    End Sub

#End Region

#Region " Botões "

    Private Sub Button_Imprimir_Enviar_Click() Handles Button_Imprimir_Enviar.Click

        Opcoes_Pedido_Compra()

    End Sub

#End Region

#Region " SUB-ROTINAS "

    Private Sub Opcoes_Pedido_Compra()

        ' Enviar_Email only starts the chain of screens and returns, so this log entry is written
        ' before any e-mail has actually been sent.
        If Cbo_Enviar.IsSelected Then

            Enviar_Email()
            Dim Log_Descricao As String = "Enviou e-mail"
            Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, _
                         S9_Classe_Dados.Util.Log.Enum.Telas.Encomenda, _
                         S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.Envio_Email, _
                         Log_Descricao)

        ElseIf Cbo_Imprimir.IsSelected Then
            ' Only a successful report opening is logged; on an exception its message is shown and
            ' focus returns to the action button.
            Try
                Controlador_Encomendas_Entrada.Abrir_Relatorio_Pedidos_Gerados()
                Dim Log_Descricao As String = "Imprimiu o relatório."
                Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, _
                             S9_Classe_Dados.Util.Log.Enum.Telas.Encomenda, _
                             S9_Classe_Dados.Util.Log.Enum.Acao_INTERMEDIARIO.impressao, _
                             Log_Descricao)
            Catch ex As Exception
                S9_Funcoes.Dialogo.Exibir(Tela_Raiz, _
                                           Tela_em_Si, _
                                           "Erro", _
                                           ex.Message, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
            End Try
        End If

    End Sub

    Private Sub Enviar_Email()

        ' Mensagem_Erro stays empty only when validation passes, and that selects the send path. A
        ' Campo_Obrigatorio_Branco error also marks and focuses the combo box it names, while
        ' other exceptions only supply a message.
        Dim Mensagem_Erro As String = ""
        Dim Campo_Focar As Control = Button_Imprimir_Enviar

        Try

            Controlador_Encomendas_Entrada.Validar_Email()

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            Mensagem_Erro = ex.Message

            ' Field names other than these two leave the focus target on the action button.
            Select Case ex.Nome_Campo
                Case "Configuração de E-mail"
                    Combo_Config_Email.Mensagem_Erro = ex.Message
                    Campo_Focar = Combo_Config_Email
                Case "Layout de E-mail"
                    Combo_Config_Layout.Mensagem_Erro = ex.Message
                    Campo_Focar = Combo_Config_Layout
            End Select
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try

        If Not String.IsNullOrEmpty(Mensagem_Erro) Then

            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                                      Tela_em_Si, _
                                      "Atenção", _
                                      Mensagem_Erro, , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Campo_Focar)

        Else

            ' Only the supplier of the first order in the list is used for the address check.
            Dim FirstEncomenda = Controlador_Encomendas_Entrada.Lista_Movimento_Encomenda.First

            Dim EmailAddress = FirstEncomenda.Controlador_Cli_For.Retorna_Um_Email
            If String.IsNullOrEmpty(EmailAddress) Then
                S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                                          Tela_em_Si, _
                                          "Atenção", _
                                           String.Format("O fornecedor '{0}' não possui e-mail cadastrado.", FirstEncomenda.Controlador_Cli_For.Linha.Nome), , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
                Exit Sub
            End If

            ' The layout screen gets the controller's e-mail permissions and the layout chosen by
            ' Ordem_Configuracao_Email_Layout. Its handlers are attached after
            ' Exibir_Sem_Tela_Busca returns, so they only receive events raised after that call.
            Dim Tela = New Tela_Configuracao_Layout_Email
            Tela.Controlador.Permissoes = Controlador_Encomendas_Entrada.Permissoes_Email
            Tela.Controlador.Acha1(Controlador_Encomendas_Entrada.Ordem_Configuracao_Email_Layout)

            Tela.Editar_Layout(S9_Ambiente.Enumerador.Tipo_Tela_Email.Movimento_Encomenda, Controlador_Encomendas_Entrada.Ordem_Configuracao_Email_Layout)
            Tela.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_em_Si, , , , True)

            AddHandler Tela.Gravar_Layout,
                Sub(Layout As S9_Classe_Dados.Configuracoes_Email_Layout, Confirmacao As Boolean)

                    ' When Confirmacao is true, the flow goes on to the preview; when it is false,
                    ' the layout was only saved, which is reported to the operator, and the flow
                    ' stops.
                    If Confirmacao Then

                        Dim EmailView As New UC_Movimento_Visualiza_Email_Criado(Controlador_Encomendas_Entrada.Email_Enviado, "Encomendas", "Pedidos de Compra")

                        ' Concluiu serves both outcomes of the preview: True starts the
                        ' controller's send and shows the wait indicator until
                        ' Processo_Envio_Email_Concluido, and False reports the cancellation.
                        Dim Concluiu =
                            Sub(Enviou As Boolean)

                                If Enviou Then
                                    Controlador_Encomendas_Entrada.Enviar_Email()

                                    _Espera_Pedido_Compras = S9_Funcoes.Espera_Circular.Exibir(Tela_Pai.Tela_Raiz, _
                                                                                               Tela_em_Si)

                                Else

                                    S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                                                              Tela_em_Si, _
                                                              "Atenção", _
                                                              "Envio de e-mail cancelado.", , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)

                                End If

                            End Sub


                        AddHandler EmailView.Prosseguiu, Sub() Concluiu(True)
                        AddHandler EmailView.Fechou, Sub() Concluiu(False)
                        ' When the preview loads, a handler on the text overlay's Fechou_Tela sets
                        ' the editor to Edit or ReadAndSelect, according to PERMITE_ALTERAR_EMAIL.
                        AddHandler EmailView.Loaded, Sub()
                        AddHandler EmailView.TXTextControl_Overlay.Fechou_Tela,
                        Sub()

                            If Controlador_Encomendas_Entrada.Permissoes_Email.PERMITE_ALTERAR_EMAIL Then
                                EmailView.TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.Edit
                            Else
                                EmailView.TXTextControl_Overlay.TextControl.EditMode = TXTextControl.EditMode.ReadAndSelect
                            End If

                        End Sub
                                                     End Sub

                        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(EmailView, Tela_Pai.Tela_Raiz, Tela_em_Si)

                        If String.IsNullOrEmpty(EmailAddress) Then
                            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                                                      Tela_em_Si, _
                                                      "Atenção", _
                                       String.Format("O fornecedor '{0}' não possui e-mail cadastrado.", FirstEncomenda.Controlador_Cli_For.Linha.Nome), , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
                            Exit Sub
                        End If
                    Else

                        S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", "O layout '" & Layout.Nome_Configuracao & "' foi gravado.", , , , , , , Button_Voltar)

                    End If

                End Sub

            ' Closing the layout screen is reported as a cancelled send, with focus returning to
            ' the action button.
            AddHandler Tela.Fechou_Tela,
                Sub()
                    S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, _
                                              Tela_em_Si, _
                                              "Atenção", _
                                              "Envio de e-mail cancelado.", , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
                End Sub

        End If

    End Sub

#End Region


End Class
