' Shows the purchase orders held by a shared controller and lets the user print a report of them
' or e-mail them to their suppliers. The constructor binds the view to the controller, and the
' combo box switches the single action button between printing and sending. F2 triggers the button
' and Escape closes the view. Sending checks permission, the controller's e-mail settings and that
' every supplier has an e-mail contact, then opens a layout screen. Saving a layout starts the
' controller's send, and a wait indicator stays up until the controller raises its completion
' event.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Excecao
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports System.Data.Linq.SqlClient
Imports S9_Classe_Dados.Util.Data.Extensions
Imports S9_Classe_Dados.Util.Log
Imports System.ComponentModel
Imports Enum_Modulo = S9_Classe_Dados.Util.Log.[Enum].Modulo
Imports Enum_Telas = S9_Classe_Dados.Util.Log.[Enum].Telas
Imports Enum_Acao_INTERMEDIARIO = S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO

''' <summary>
''' User control that acts on a generated purchase-order batch through
''' Controlador_Encomendas_Entrada. It raises Fechou_Tela after hiding itself so the owner can
''' react.
''' </summary>
Public Class UC_Encomenda_Pedido_Compra_Pedidos_Gerados

#Region "Eventos"

    ''' <summary>
    ''' Raised after the hide animation is started, both from the back button and from Escape.
    ''' </summary>
    Public Event Fechou_Tela()

#End Region

#Region "Atributos"

    ''' <summary>
    ''' Must be set before any dialog or layout screen opens, because they anchor on
    ''' Tela_Pai.Tela_Raiz.
    ''' </summary>
    Public Property Tela_Pai As Tela_Encomenda_Pedido_Compra
    ''' <summary>
    ''' Declared WithEvents so that Processo_Envio_Email_Concluido can close the wait indicator when
    ''' a send finishes.
    ''' </summary>
    Private WithEvents _Controlador_Encomendas_Entrada As Classe_Movimento_Encomendas_Pedido_Compra

    ''' <summary>
    ''' Set in the Gravar_Layout handler just before the controller sends, and hidden in the
    ''' completion handler.
    ''' </summary>
    Private _Espera_Pedido_Compras As Espera_Circular

#End Region

#Region "Propriedades"

    Public ReadOnly Property Controlador_Encomendas_Entrada() As Classe_Movimento_Encomendas_Pedido_Compra
        Get
            Return _Controlador_Encomendas_Entrada
        End Get
    End Property


#End Region

#Region "Comandos"

#Region "Fechar Tela"

    Private Sub Button_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Voltar.Click
        ' Same hide-then-notify sequence as the Escape key in the KeyDown handler.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
        RaiseEvent Fechou_Tela()
    End Sub

#End Region

#End Region

#Region "Metodos"

#Region "Selecionar Primeiro Controle"

    Private Sub UC_Encomenda_Pedido_Compra_Pedidos_Gerados_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static keeps the flag across calls, so initial focus is set only on the first Loaded,
        ' even if the control is loaded again after being re-added to the visual tree.
        Static _pedidoCarregado As Boolean = False
        If _pedidoCarregado = True Then Exit Sub
        _pedidoCarregado = True
        Setar_Foco_Inicial()
    End Sub

    Private Sub Setar_Foco_Inicial()
        Combo_Imprimir_Enviar.Focus()
    End Sub

#End Region

#Region "Teclas Enter e Escape"

    Private Sub UC_Encomenda_Pedido_Compra_Pedidos_Gerados_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marks the key handled up front; the Case Else branch undoes this so keys other than F2
        ' and Escape keep routing normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2

                ' F2 runs the action only while the button is enabled. Focusing it first moves
                ' focus off any edited field before the action runs.
                If Button_Imprimir_Enviar.IsEnabled = True Then
                    Button_Imprimir_Enviar.Focus()
                    Button_Imprimir_Enviar_Click()
                End If

            Case Key.Escape

                ' Escape closes exactly as Button_Voltar does.
                Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

                RaiseEvent Fechou_Tela()

            Case Else
                e.Handled = False
        End Select
    End Sub

#End Region

    Private Sub _Controlador_Encomendas_Entrada_Processo_Envio_Email_Concluido() Handles _Controlador_Encomendas_Entrada.Processo_Envio_Email_Concluido
        ' Relies on _Espera_Pedido_Compras having been set in the Gravar_Layout handler before the
        ' controller's Enviar_Email was called.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Pedido_Compras, 300, 0, True, Nothing, False, Nothing)
        ' A sending that stopped says why.
        If Controlador_Encomendas_Entrada.Erro_Envio_Email IsNot Nothing Then
            ' The dialog returns focus to Button_Imprimir_Enviar.
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", Controlador_Encomendas_Entrada.Erro_Envio_Email.Message, , , , , Tamanhos_Dialogo_Modal.Media, , Button_Imprimir_Enviar)
        End If
    End Sub

    Public Sub New(Controlador_Encomendas As Classe_Movimento_Encomendas_Pedido_Compra)

        InitializeComponent()

        ' Assigning the WithEvents field hooks the completion handler to this controller.
        _Controlador_Encomendas_Entrada = Controlador_Encomendas

        ' XAML bindings resolve against the same controller instance the code uses.
        DataContext = Controlador_Encomendas

        ' Seleciona a primeira opcao do combo
        Combo_Imprimir_Enviar.SelectedIndex = 0

    End Sub

    Private Sub Combo_Imprimir_Enviar_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Combo_Imprimir_Enviar.SelectionChanged

        ' Index 0 is print and index 1 is send. Setting index 0 in the constructor fires this
        ' handler, so the caption starts as "Imprimir".
        If Combo_Imprimir_Enviar.SelectedIndex = 0 Then
            Button_Imprimir_Enviar.Content = "Imprimir"
        ElseIf Combo_Imprimir_Enviar.SelectedIndex = 1 Then
            Button_Imprimir_Enviar.Content = "Enviar"
        End If
    End Sub

#End Region

#Region "Functions"

#Region "Comando Imprimir"

    ''' <summary>
    ''' Has no parameters so that the KeyDown handler can call it directly for F2 as well as on
    ''' click.
    ''' </summary>
    Private Sub Button_Imprimir_Enviar_Click() Handles Button_Imprimir_Enviar.Click

        Opcoes_Pedido_Compra()

    End Sub


    Private Sub Opcoes_Pedido_Compra()
        ' The branch is chosen by which combo item is selected, not by the caption.
        If Cbo_Enviar.IsSelected = True Then
            'Verifica permissão para enviar email
            If Controlador_Encomendas_Entrada.Permissoes_Email.PERMITE_ENVIAR_EMAIL = False Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não possui permissão para enviar e-mails.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Button_Imprimir_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            Dim Msg_Erro As String = ""
            ' Defaults to the action button, so errors that cannot be tied to a specific combo
            ' still return focus somewhere.
            Dim Erro_Campo As Control = Button_Imprimir_Enviar
            Try
                Controlador_Encomendas_Entrada.Validar_Email()
            Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                Msg_Erro = ex.Message
                ' A blank-field error names the field, so the matching combo gets an inline error
                ' message and receives focus when the dialog closes.
                Select Case ex.Nome_Campo
                    Case "Configuração de E-mail"
                        Combo_Config_Email.Mensagem_Erro = ex.Message
                        Erro_Campo = Combo_Config_Email
                    Case "Layout de E-mail"
                        Combo_Config_Layout.Mensagem_Erro = ex.Message
                        Erro_Campo = Combo_Config_Layout
                End Select
            Catch ex As Exception
                Msg_Erro = ex.Message
            End Try

            'Se tiver mensagem de erro, exibe na tela e sai da rotina
            If Not String.IsNullOrEmpty(Msg_Erro) Then
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", Msg_Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Erro_Campo, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            'Verifica se todos os fornecedores possuem email cadastrado
            Dim Qtd_Email As Integer = 0
            ' The orders' suppliers, each once.
            Dim Ordens As List(Of Integer) = (From F In Controlador_Encomendas_Entrada.Lista_Movimento_Encomenda
                                              Select F.Controlador_Cli_For.Linha.Ordem).Distinct.ToList
            ' Opens a short-lived context only for the contact count, and the Using block disposes
            ' it before any dialog is shown.
            Using db As S9DbContext = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

                ' This counts suppliers with at least one e-mail contact, each once.
                Qtd_Email = (From Contatos In db.Set(Of Cli_For_Contatos)()
                             Where Ordens.Contains(Contatos.Ordem_Cli_For) And Contatos.Email <> ""
                             Select Contatos.Ordem_Cli_For).Distinct.Count
            End Using

            ' The send goes ahead only when that count equals the number of the orders' suppliers.
            ' Otherwise nothing is sent.
            If Qtd_Email <> Ordens.Count Then
                ' Example: orders for suppliers 10, 10 and 12 give Ordens {10, 12}, count 2. If
                ' only supplier 10 has contacts with an e-mail, even two of them, the distinct
                ' count is 1, so this message appears.
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Um ou mais fornecedores não possuem e-mail cadastrado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Button_Imprimir_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If

            ' A Stack built from the list pushes the items in list order, so Pop returns the last
            ' item in the list first.
            Dim PilhaItem As New Stack(Of Classe_Movimento_Entrada_Tela_Entrada)(Controlador_Encomendas_Entrada.Lista_Movimento_Encomenda)

            ' Returns as soon as the layout screen is shown. The send itself happens later, when
            ' the user saves a layout.
            Enviar_Email(PilhaItem)

            ' Written right after the layout screen opens, whether or not the user later confirms
            ' or cancels.
            Dim DescLog As String = "Enviou e-mail"
            Log.Escrever(Enum_Modulo.Estoque, Enum_Telas.Pedido_Compra_Pedidos_Gerados, Enum_Acao_INTERMEDIARIO.Movimento_Enviou_Email, DescLog)
        ElseIf Cbo_Imprimir.IsSelected = True Then
            Try
                ' The log entry is written only if the report opens without throwing. Otherwise
                ' the exception text is shown.
                Controlador_Encomendas_Entrada.Abrir_Relatorio_Pedidos_Gerados()

                Dim DescLog As String = "Imprimiu Relatório"
                Log.Escrever(Enum_Modulo.Estoque, Enum_Telas.Pedido_Compra_Pedidos_Gerados, Enum_Acao_INTERMEDIARIO.Relatorio_Impresso, DescLog)
            Catch ex As Exception
                Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Button_Imprimir_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
            End Try
        End If
    End Sub

    Private Sub Enviar_Email(ItensPendentes As Stack(Of Classe_Movimento_Entrada_Tela_Entrada))
        ' Each call takes one item off the shared stack. The chain of calls ends when the stack is
        ' empty.
        Dim ItemAtual As Classe_Movimento_Entrada_Tela_Entrada = ItensPendentes.Pop

        ' A new layout screen is made for each call, so its handlers belong to that instance only.
        Dim tela_Config_email = New Tela_Configuracao_Layout_Email

        'Passa as permissoes para a tela nova
        tela_Config_email.Controlador.Permissoes = Controlador_Encomendas_Entrada.Permissoes_Email

        'Acha o email de acordo com a ordem
        tela_Config_email.Controlador.Acha1(Controlador_Encomendas_Entrada.Ordem_Configuracao_Email_Layout)

        ' Opens the layout stored on the controller in edit mode for the purchase-order e-mail
        ' type.
        tela_Config_email.Editar_Layout(Enumerador.Tipo_Tela_Email.Pedido_Compra, Controlador_Encomendas_Entrada.Ordem_Configuracao_Email_Layout)
        ' The handlers added below are attached after the screen is shown. They run later, when
        ' the user saves or closes it.
        tela_Config_email.Exibir_Sem_Tela_Busca(Tela_Pai.Tela_Raiz, Tela_em_Si, False, False, False, True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao)
        ' Runs when the user saves a layout. It applies the chosen layout and starts the send for
        ' the whole batch.
        AddHandler tela_Config_email.Gravar_Layout, Sub(Classe_Layout, Tela_Filha)
                                                        ' The e-mail made for the order (a preview with recipient, subject and item, handed over with the layout) and its sender are in no file, so their lines stand commented out and nothing is sent.
                                                        'Dim EmailCriado As UC_Movimento_Visualiza_Email_Criado = Classe_Layout.Controle_Email
                                                        ' The user can edit the body only with
                                                        ' PERMITE_ALTERAR_EMAIL. Otherwise the text is
                                                        ' read-only.
                                                        'EmailCriado.TXTextControl_Overlay.TextControl.EditMode = If(Controlador_Encomendas_Entrada.Permissoes_Email.PERMITE_ALTERAR_EMAIL = True, TXTextControl.EditMode.ReadAndWrite, TXTextControl.EditMode.ReadOnly)
                                                        'Controlador_Encomendas_Entrada.Controlador_Email.Controle_Email_Criado = EmailCriado

                                                        Dim Msg_Erro As String = ""
                                                        Dim Controle_Erro As Control = Button_Imprimir_Enviar
                                                        Try
                                                            'Controlador_Encomendas_Entrada.Controlador_Email.Enviar_Email_Sync()
                                                            ' The controller sends every generated order's e-mail at once, with the layout confirmed.
                                                            Controlador_Encomendas_Entrada.Ordem_Configuracao_Email_Layout = Classe_Layout.Ordem
                                                            ' Validates again because the layout order has just
                                                            ' changed.
                                                            Controlador_Encomendas_Entrada.Validar_Email()
                                                            ' Shown before the send starts and closed by the
                                                            ' controller's completion event.
                                                            _Espera_Pedido_Compras = Espera_Circular.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si)
                                                            ' A single call covers every generated order, which
                                                            ' is why the stack is cleared afterwards.
                                                            Controlador_Encomendas_Entrada.Enviar_Email()
                                                            ' Emptying the stack makes the check below end the
                                                            ' chain instead of opening another layout screen.
                                                            ItensPendentes.Clear()
                                                        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
                                                            ' For these errors, and for the general Exception
                                                            ' case, Msg_Erro is left non-empty, so the block
                                                            ' below does not continue the chain.
                                                            Msg_Erro = ex.Message
                                                            Select Case ex.Nome_Campo
                                                                Case "Destinatário"
                                                                    'Dim Ctrl_Enviar_Email_Para As JaltaRioComboBox = EmailCriado.Ctrl_Ctrl_Enviar_Email_Para
                                                                    'Ctrl_Enviar_Email_Para.Mensagem_Erro = ex.Message
                                                                    'Controle_Erro = Ctrl_Enviar_Email_Para
                                                                Case "Assunto"
                                                                    'Controle_Erro = EmailCriado.Ctrl_Assunto
                                                                    'EmailCriado.Ctrl_Assunto.Mensagem_Erro = ex.Message
                                                            End Select
                                                        Catch ex As Excecoes.Usuario.Usuario_Sem_Permissao
                                                            ' Permission errors show a dialog whose close
                                                            ' callback continues the chain: the next item if one
                                                            ' remains, otherwise focus moves on.
                                                            Msg_Erro = ex.Message
                                                            Dim Mensagem As String = ex.Message
                                                            'Usuário sem permissão não pode alterar o e-mail
                                                            If TypeOf ex Is Excecoes.Usuario.Alterar_Email_Item_Sem_Permissao Then
                                                                'Mensagem = "Item '" & EmailCriado.Ctrl_Item_Email & "' não pode ter o e-mail alterado. O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não possui permissão para alterar o e-mail."
                                                            End If

                                                            Dialogo.Exibir(Tela_Raiz, Tela_em_Si, "Atenção", Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Nothing, Sub()
                                                                                                                                                                                                  If ItensPendentes.Count > 0 Then
                                                                                                                                                                                                      Enviar_Email(ItensPendentes)
                                                                                                                                                                                                  Else
                                                                                                                                                                                                      ' Moves keyboard focus from the parent screen to its
                                                                                                                                                                                                      ' next focusable element.
                                                                                                                                                                                                      CType(Tela_Pai, FrameworkElement).MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                                                                                                                                                  End If
                                                                                                                                                                                              End Sub, "", TextAlignment.Center, False, True, False)
                                                            ' Leaves here so the block below does not continue
                                                            ' the chain a second time. The dialog callback does
                                                            ' that instead.
                                                            Exit Sub
                                                        Catch ex As Exception
                                                            Msg_Erro = ex.Message
                                                        End Try

                                                        'With EmailCriado

                                                            If Msg_Erro = "" Then
                                                                ' Reached after a successful send, when the stack
                                                                ' has just been cleared, so this normally takes the
                                                                ' focus branch.
                                                                If ItensPendentes.Count > 0 Then
                                                                    Enviar_Email(ItensPendentes)
                                                                Else
                                                                    CType(Tela_Pai, FrameworkElement).MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                                                End If
                                                            End If
                                                        'End With
                                                    End Sub

        ' Closing the layout screen without saving only reports the cancellation. The remaining
        ' stack items are not processed.
        AddHandler tela_Config_email.Fechou_Tela, Sub()
                                                      Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_em_Si, "Atenção", "Envio de e-mail cancelado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Button_Imprimir_Enviar, Nothing, "", TextAlignment.Center, False, True, False)
                                                  End Sub
    End Sub
#End Region

#End Region

End Class
