' Displays one movement record, loaded by its order number into a controller that is the
' DataContext of the screen. From it the user opens linked branch, client, employee and product
' screens, fiscal-document popups and a view-only payment screen. The constructor resolves the
' order, loads it with Acha1 and, only when it is found, calls Mostra_Oculta_Efetivacao. That
' method reveals or hides status panels by starting named storyboard resources retargeted at each
' panel. Child screens are shown over Tela_Raiz/Tela_Em_Si through Modulo_Animacoes, and their
' Fechou_Tela events send focus back to B_Voltar.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Funcoes

Public Class Tela_Link_Movimento

    ''' <summary>
    ''' Controller shared by the whole screen and the two status grids. Movimento,
    ''' Movimento_Entrega, Linha, Somente_Servicos and the payment controller are all read from it.
    ''' </summary>
    Private WithEvents _Controlador As New S9_Classes.Classe_Link_Movimento
    ''' <summary>
    ''' Order actually loaded, which differs from the constructor argument when
    ''' Utilizando_Financeiro_Contas is True.
    ''' </summary>
    Private _Ordem As Int32

    ''' <summary>
    ''' Raised by B_Voltar_Click from the callback given to Ocultar_Tela, so listeners hear it after
    ''' the hide animation has been started.
    ''' </summary>
    Public Event Fechou_Tela()

#Region "Instâncias"

    ''' <summary>
    ''' Held WithEvents so Sub_Tela_Fechou can catch Fechou_Tela. Each click replaces the reference,
    ''' so only the screen opened last through a field is listened to.
    ''' </summary>
    Private WithEvents _Tela_Func As Tela_Link_Funcionario
    Private WithEvents _Tela_Func2 As Tela_Link_Funcionario
    Private WithEvents _Tela_Cliente As Tela_Link_Cliente
    Private WithEvents _Tela_Cliente2 As Tela_Link_Cliente
    Private WithEvents _Tela_Filial As Tela_Link_Filial
    Private WithEvents _Tela_Produto As Tela_Link_Produto
#End Region

    ''' <summary>
    ''' Habilita_Botoes is copied to the controller after loading, and Utilizando_Financeiro_Contas
    ''' says that Ordem names a financial record rather than a movement.
    ''' </summary>
    Public Sub New(Ordem As Int32, Optional Habilita_Botoes As Boolean = True, Optional Utilizando_Financeiro_Contas As Boolean = False)

        InitializeComponent()

        ' Borda_Foco takes focus here and again in the Loaded handler.
        Me.Borda_Foco.Focus()

        If Utilizando_Financeiro_Contas = True Then
            ' The controller translates the financial order into the movement order, and that
            ' result is what Acha1 loads.
            Me._Ordem = Me._Controlador.Retorna_Ordem_Movimento_Pelo_Financeiro(Ordem)
        Else
            Me._Ordem = Ordem
        End If

        Me.DataContext = Me._Controlador

        ' Panels are evaluated only when Acha1 reports a match; otherwise every panel keeps its
        ' XAML initial state.
        Dim _achou As Boolean = _Controlador.Acha1(Me._Ordem)
        Me._Controlador.Habilita_Botoes = Habilita_Botoes

        ' One listbox-level handler for the bubbling ButtonBase.Click covers buttons in every item
        ' template. The handler then walks up to the ListBoxItem that was clicked.
        Me.Listbox_Documentos_Fiscais.AddHandler(ButtonBase.ClickEvent, New RoutedEventHandler(AddressOf Listbox_Documentos_Fiscais_Selecionou_Modelo))

        ' Both grids get the controller explicitly as well, so their bindings resolve against it.
        Me.Grid_Situacao_Estoque.DataContext = Me._Controlador
        Me.Grid_Situacao_Financeiro.DataContext = Me._Controlador

        If _achou = True Then
            Me.Mostra_Oculta_Efetivacao()
        End If

    End Sub

    ''' <summary>
    ''' Makes two independent decisions. The stock panels follow the first matching branch: a sale
    ''' operation, then an expedition status other than NENHUMA, then a non-empty delivery status,
    ''' otherwise the plain effect flags. The financial panels then follow their own flags. Example:
    ''' not a sale, expedition NENHUMA, delivery "", Efetivado_Estoque True, Desefetivado_Estoque
    ''' False and Somente_Servicos False reaches the last branch. It shows
    ''' Conteudo_Estoque_Efetivado and hides the service, not-effected and undone panels.
    ''' </summary>
    Public Sub Mostra_Oculta_Efetivacao()

        Dim _Situacao As String
        Dim _Situacao_Exp As String
        Dim _Situacao_Entrega As String

        ' Codes are compared as strings produced by Ex_Enumeradores.Ler_Codigo. A sale takes
        ' precedence over any expedition or delivery status.
        If Me._Controlador.Movimento.Tipo_Operacao = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Operacao_Saida.MOVIMENTO_VENDA) Then

            _Situacao = Me._Controlador.Movimento.Situacao_VEF

            If _Situacao = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_VEF.ABERTO) Then

                ' The status storyboard targets Conteudo_Estoque_Efetivado. When the status
                ' matches none of the three codes, no status animation starts.
                Me.Exibir_Aba_VEF_Aberto(Me.Conteudo_Estoque_Efetivado)

            ElseIf _Situacao = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_VEF.CONCLUIDO) Then

                Me.Exibir_Aba_VEF_Concluido(Me.Conteudo_Estoque_Efetivado)

            ElseIf _Situacao = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_VEF.CANCELADO) Then

                Me.Exibir_Aba_VEF_Cancelado(Me.Conteudo_Estoque_Efetivado)

            End If

            ' When stock was effected and later undone, the undone panel is shown and the other
            ' two are hidden, including the one the status storyboard just targeted.
            If Me._Controlador.Movimento.Desefetivado_Estoque = True AndAlso Me._Controlador.Movimento.Efetivado_Estoque = True Then

                Exibir_Aba_Desefetivacao(Conteudo_Estoque_Desefetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)

            End If

        ElseIf Me._Controlador.Movimento.Situacao_Expedicao <> Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.NENHUMA) Then

            ' Reached only for non-sale operations whose expedition status is not NENHUMA.
            _Situacao_Exp = Me._Controlador.Movimento.Situacao_Expedicao

            If _Situacao_Exp = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.INICIAR_VEICULO) Then
                Me.Exibir_Aba_Expedicao_Aberto(Me.Conteudo_Estoque_Efetivado)

            ElseIf _Situacao_Exp = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Situacao_Expedicao.CARREGAR_CAMINHAO) Then
                ' The concluded variant starts the storyboard stored under the key
                ' Exibir_Aba_Expedicao_Conferido.
                Me.Exibir_Aba_Expedicao_Concluido(Me.Conteudo_Estoque_Efetivado)
            End If

            If Me._Controlador.Movimento.Desefetivado_Estoque = True AndAlso Me._Controlador.Movimento.Efetivado_Estoque = True Then

                Exibir_Aba_Desefetivacao(Conteudo_Estoque_Desefetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)

            End If

        ElseIf Me._Controlador.Movimento_Entrega.Situacao <> "" Then

            ' Reached only when the operation is not a sale and the expedition is NENHUMA. An
            ' empty Situacao string skips this branch.
            _Situacao_Entrega = Me._Controlador.Movimento_Entrega.Situacao

            If _Situacao_Entrega = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Entrega.AGUARDAR) Then

                Exibir_Aba_Expedicao_Aberto(Conteudo_Estoque_Efetivado)

            ElseIf _Situacao_Entrega = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Entrega.ENTREGANDO) OrElse
                   _Situacao_Entrega = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Situacao_Entrega.FINALIZADO) Then

                ' ENTREGANDO and FINALIZADO share the concluded look; AGUARDAR gets the open one.
                Exibir_Aba_Expedicao_Concluido(Conteudo_Estoque_Efetivado)

            End If

            If Me._Controlador.Movimento.Desefetivado_Estoque = True AndAlso Me._Controlador.Movimento.Efetivado_Estoque = True Then

                Exibir_Aba_Desefetivacao(Conteudo_Estoque_Desefetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
                Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)

            End If

        Else

            ' No sale, expedition or delivery status applies, so the panels depend only on the
            ' effect and undo flags.
            If Me._Controlador.Movimento.Efetivado_Estoque = True AndAlso Me._Controlador.Movimento.Desefetivado_Estoque = False Then

                ' Service-only movements use their own effected panel, and the stock panel is
                ' hidden in its place.
                If Me._Controlador.Somente_Servicos = True Then
                    Me.Exibir_Aba_Efetivacao(Me.Conteudo_Somente_Servico_Efetivado)
                    Me.Ocultar_Aba_Efetivacao(Me.Conteudo_Estoque_Efetivado)
                Else
                    Me.Exibir_Aba_Efetivacao(Me.Conteudo_Estoque_Efetivado)
                    Me.Ocultar_Aba_Efetivacao(Me.Conteudo_Somente_Servico_Efetivado)
                End If

                Me.Ocultar_Aba_Efetivacao(Me.Conteudo_Estoque_Nao_Efetivado)
                Me.Ocultar_Aba_Efetivacao(Me.Conteudo_Estoque_Desefetivado)

            ElseIf Me._Controlador.Movimento.Desefetivado_Estoque = True AndAlso
                Me._Controlador.Movimento.Efetivado_Estoque = True Then

                ' Same split for the undone state: the service-only or stock undone panel is shown
                ' and the other one is hidden.
                If Me._Controlador.Somente_Servicos = True Then
                    Me.Exibir_Aba_Desefetivacao(Conteudo_Somente_Servico_Desefetivado)
                    Me.Ocultar_Aba_Efetivacao(Conteudo_Estoque_Desefetivado)
                Else
                    Me.Exibir_Aba_Desefetivacao(Conteudo_Estoque_Desefetivado)
                    Me.Ocultar_Aba_Efetivacao(Conteudo_Somente_Servico_Desefetivado)
                End If

                Me.Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
                Me.Ocultar_Aba_Efetivacao(Me.Conteudo_Estoque_Efetivado)

            Else

                ' When nothing was effected, every stock panel is hidden, including
                ' Conteudo_Estoque_Nao_Efetivado.
                Me.Ocultar_Aba_Efetivacao(Conteudo_Estoque_Nao_Efetivado)
                Me.Ocultar_Aba_Efetivacao(Conteudo_Estoque_Desefetivado)
                Me.Ocultar_Aba_Efetivacao(Conteudo_Estoque_Efetivado)

            End If

        End If

        ' Runs after any stock branch. Effected and not undone shows the effected panel, effected
        ' and undone shows the undone panel, and any other combination hides all three.
        If Me._Controlador.Movimento.Efetivado_Financeiro = True AndAlso Me._Controlador.Movimento.Desefetivado_Financeiro = False Then

            Me.Exibir_Aba_Efetivacao(Conteudo_Financ_Efetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Nao_Efetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Desefetivado)

        ElseIf Me._Controlador.Movimento.Desefetivado_Financeiro = True AndAlso Me._Controlador.Movimento.Efetivado_Financeiro = True Then

            Me.Exibir_Aba_Desefetivacao(Conteudo_Financ_Desefetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Nao_Efetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Efetivado)

        Else

            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Nao_Efetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Desefetivado)
            Me.Ocultar_Aba_Efetivacao(Conteudo_Financ_Efetivado)

        End If

    End Sub

    ''' <summary>
    ''' Every panel helper follows the same pattern: fetch a Storyboard resource by key, point each
    ''' child timeline at Alvo, then Begin. The resource instance is shared, so each call retargets
    ''' it before starting it.
    ''' </summary>
    Protected Sub Exibir_Aba_VEF_Aberto(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_VEF_Aberto")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Same pattern with the concluded VEF storyboard.
    ''' </summary>
    Protected Sub Exibir_Aba_VEF_Concluido(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_VEF_Concluido")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Same pattern with the cancelled VEF storyboard.
    ''' </summary>
    Protected Sub Exibir_Aba_VEF_Cancelado(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_VEF_Cancelado")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Used both for INICIAR_VEICULO and for the delivery status AGUARDAR.
    ''' </summary>
    Protected Sub Exibir_Aba_Expedicao_Aberto(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_Expedicao_Aberto")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    Protected Sub Exibir_Aba_Expedicao_Concluido(ByVal Alvo As FrameworkElement)

        ' The resource key here differs from the method name.
        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_Expedicao_Conferido")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Shared by the stock, service-only and financial effected panels.
    ''' </summary>
    Protected Sub Exibir_Aba_Efetivacao(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_Efetivacao")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Shared by every undone panel, for stock, service-only and financial.
    ''' </summary>
    Protected Sub Exibir_Aba_Desefetivacao(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Exibir_Aba_Desefetivacao")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    ''' <summary>
    ''' Every hide in Mostra_Oculta_Efetivacao goes through this single storyboard, whatever the
    ''' panel's status.
    ''' </summary>
    Private Sub Ocultar_Aba_Efetivacao(ByVal Alvo As FrameworkElement)

        Dim _Story_Carregar_Opacidade As Storyboard = Me.FindResource("Ocultar_Aba_Efetivacao")

        For Each child As Timeline In _Story_Carregar_Opacidade.Children
            Storyboard.SetTarget(child, Alvo)
        Next

        _Story_Carregar_Opacidade.Begin()

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        ' Fechou_Tela is raised inside the lambda handed to Ocultar_Tela rather than directly
        ' here.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)

    End Sub

    Private Sub Tela_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled first and reset in Case Else, so only Escape is consumed and other keys
        ' keep routing.
        e.Handled = True

        Select Case e.Key

            Case Key.Escape

                ' Escape does nothing while B_Voltar is disabled. The click handler is called with
                ' Nothing arguments, which it does not read.
                If Me.B_Voltar.IsEnabled = True Then
                    Me.B_Voltar_Click(Nothing, Nothing)
                End If

            Case Else
                e.Handled = False
        End Select

    End Sub

#Region "Acao clicou"

    Private Sub B_Nome_Filial_Click() Handles B_Nome_Filial.Click

        ' An order of 0 means no linked branch, so the click is ignored. The other name buttons
        ' follow the same rule.
        If Me._Controlador.Linha.Ordem_Filial = 0 Then Exit Sub

        ' A new screen is built on every click and replaces the previous reference.
        Me._Tela_Filial = New Tela_Link_Filial(Me._Controlador.Linha.Ordem_Filial, True)

        Modulo_Animacoes.Exibir_Tela(Me._Tela_Filial, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Cliente_Click() Handles B_Nome_Cliente.Click

        If Me._Controlador.Linha.Ordem_Cliente = 0 Then Exit Sub

        Me._Tela_Cliente = New Tela_Link_Cliente(Me._Controlador.Linha.Ordem_Cliente, True)

        Modulo_Animacoes.Exibir_Tela(Me._Tela_Cliente, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Vendedor1_Click() Handles B_Nome_Vendedor_1.Click

        If Me._Controlador.Linha.Ordem_Vendedor1 = 0 Then Exit Sub

        ' Both vendor buttons assign _Tela_Func, so only the last vendor screen opened raises
        ' Fechou_Tela here.
        Me._Tela_Func = New Tela_Link_Funcionario(Me._Controlador.Linha.Ordem_Vendedor1, True)

        Modulo_Animacoes.Exibir_Tela(Me._Tela_Func, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Vendedor2_Click() Handles B_Nome_Vendedor_2.Click

        If Me._Controlador.Linha.Ordem_Vendedor2 = 0 Then Exit Sub

        Me._Tela_Func = New Tela_Link_Funcionario(Me._Controlador.Linha.Ordem_Vendedor2, True)

        Modulo_Animacoes.Exibir_Tela(Me._Tela_Func, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub B_Nome_Comissionado_Click() Handles B_Nome_Comissionado.Click

        If Me._Controlador.Linha.Ordem_Comissionado = 0 Then Exit Sub

        ' The commissioned party is opened in a client screen, keyed by Ordem_Comissionado.
        Me._Tela_Cliente = New Tela_Link_Cliente(Me._Controlador.Linha.Ordem_Comissionado, True)

        Modulo_Animacoes.Exibir_Tela(Me._Tela_Cliente, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Codigo_Click(ByVal Sender As Object, ByVal e As Botao_Clicado_EventArgs)

        ' e.Item is converted implicitly, so an item of any other type fails at this assignment.
        Dim _view_item_movimento As View_Movimento_Prod_Serv = e.Item

        Dim _tela_link_produto As New Tela_Link_Produto(_view_item_movimento.Ordem_Prod_Serv, True)

        ' The product screen lives only in a local variable, so Sub_Tela_Fechou never hears it
        ' close. Its B_Voltar is passed as the last argument, where the other openers pass
        ' Nothing.
        Modulo_Animacoes.Exibir_Tela(_tela_link_produto, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, _tela_link_produto.B_Voltar)

    End Sub

    Private Sub Sub_Tela_Fechou() Handles _Tela_Produto.Fechou_Tela, _Tela_Filial.Fechou_Tela, _Tela_Cliente.Fechou_Tela,
                                          _Tela_Func.Fechou_Tela

        ' Focus returns to B_Voltar when a child screen held in one of the WithEvents fields
        ' closes.
        Me.B_Voltar.Focus()

    End Sub

#End Region

    Private Sub Tela_Link_Movimento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The grid takes focus first and Borda_Foco second, so Borda_Foco ends up with focus.
        Me.DataGrid_Cobranca_Cliente.Focus()
        Me.Borda_Foco.Focus()

    End Sub

    Private Sub B_Outras_Formas_Click(sender As Object, e As RoutedEventArgs) Handles B_Outras_Formas.Click

        ' The payment screen opens only after the financial side has been effected; otherwise a
        ' small modal explains why, anchored at B_Outras_Formas.
        If Me._Controlador.Movimento.Efetivado_Financeiro = False Then

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", "Esta saída ainda não teve o financeiro efetivado.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing,
                  Me.B_Outras_Formas, Nothing, "", TextAlignment.Center, False, True, False)

            Exit Sub

        End If

        ' Built on the controller's payment controller, with no summary and no receive button, so
        ' it shows forms of payment without taking new ones.
        Dim quitar As New ReceiptPaymentScreen(Me._Controlador.Controlador_Formas_Recebimento_Pagamento, Nothing, Nothing)

        quitar.Padding = New Thickness(2)

        quitar.Permite_Resumo = False
        quitar.B_Receber.Visibility = Visibility.Collapsed

        ' Enables every payment form except client cheques, and disallows partial receipts.
        With quitar.Controlador.Configuracoes
            .Permite_Vale = True
            .Permite_Conta_Caderno = True
            .Permite_Boleto = True
            .Permite_Carne = True
            .Permite_Carteira = True
            .Permite_Cheque = True

            .Permite_Cartao_Credito = True
            .Permite_Cartao_Debito = True
            .Permite_Cartao_Convenio = True

            .Permite_Conta_Bancaria = True

            .Permite_Credito = True

            .Permite_Recebimento_Maior_Que_Total = True

            .Permite_Cheque_Cliente = False
            .Permite_Recebimento_Parcial = False
        End With

        ' Fields are disabled and the settlement-date grid hidden, keeping the screen view-only.
        quitar.Campos_Habilitados = False
        quitar.Exibe_Grid_Data_Quitacao = False

        ' Tab visibility comes from the flags just set. With credit, debit and convenio all True,
        ' the card tab shows; boleto, carne or carteira shows the instalment tab; Permite_Cheque
        ' True shows the cheque tab.
        quitar.Exibe_Aba_Cartao = If(quitar.Controlador.Configuracoes.Permite_Cartao_Credito = True OrElse quitar.Controlador.Configuracoes.Permite_Cartao_Convenio = True OrElse quitar.Controlador.Configuracoes.Permite_Cartao_Debito = True,
                    True, False)

        quitar.Exibe_Aba_Parcelamento = If(quitar.Controlador.Configuracoes.Permite_Boleto = True OrElse quitar.Controlador.Configuracoes.Permite_Carne = True OrElse quitar.Controlador.Configuracoes.Permite_Carteira = True,
                    True, False)
        quitar.Exibe_Aba_Cheque = quitar.Controlador.Configuracoes.Permite_Cheque

        Modulo_Animacoes.Exibir_Tela(quitar, Me.Tela_Raiz, Me.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

#Region "Documentos Fiscais"

    ''' <summary>
    ''' One popup field per document model, used to avoid opening a second popup of a model while
    ''' one is still open.
    ''' </summary>
    Dim _Popup_NFe As UC_Movimento_Popup_NFe
    Dim _Popup_NM2 As UC_Movimento_Popup_NM2
    Dim _Popup_Outros As UC_Movimento_Popup_Outros
    Dim _Popup_NFCe As UC_Movimento_Popup_NFCe
    Dim _Popup_CF As UC_Movimento_Popup_CF
    Dim _Popup_CFe_SAT As UC_Movimento_Popup_CFe_SAT

    Private Sub Listbox_Documentos_Fiscais_Selecionou_Modelo(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Clicks whose source is not a FrameworkElement are ignored, because the visual-tree
        ' search needs one.
        If Not TypeOf e.OriginalSource Is FrameworkElement Then Exit Sub

        Dim _lbitem = Arvore_Visual.Localiza_Visual_Parent(Of ListBoxItem)(DirectCast(e.OriginalSource, FrameworkElement), Nothing)

        If _lbitem Is Nothing Then Exit Sub

        ' Each list item's DataContext is the Movimento_Documentos_Fiscais it renders.
        Dim _documento_fiscal As Movimento_Documentos_Fiscais = _lbitem.DataContext

        ' Modelo is matched as an exact string, and every unlisted value falls to
        ' Abre_Popup_Outros.
        Select Case _documento_fiscal.Modelo

            Case "55"

                Me.Abre_Popoup_NFe(_documento_fiscal)

            Case "65"

                Me.Abre_Popoup_NFce(_documento_fiscal)

            Case "59"

                Me.Abre_Popup_CFe_SAT(_documento_fiscal)

            Case "2D"

                Me.Abre_Popoup_CF(_documento_fiscal)

            Case "02"

                Me.Abre_Popoup_M2(_documento_fiscal)

            Case Else

                Me.Abre_Popup_Outros(_documento_fiscal)

        End Select

    End Sub

    Private Sub Abre_Popoup_NFe(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        ' A popup is created only when none exists or the previous one is closed. While one is
        ' open, clicks on other documents of the same model do nothing.
        If Me._Popup_NFe Is Nothing OrElse Me._Popup_NFe.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_NFe = New UC_Movimento_Popup_NFe(Documento_Fiscal)

            Me._Popup_NFe.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Same reuse rule for the NFCe popup field.
    ''' </summary>
    Private Sub Abre_Popoup_NFce(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        If Me._Popup_NFCe Is Nothing OrElse Me._Popup_NFCe.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_NFCe = New UC_Movimento_Popup_NFCe(Documento_Fiscal)

            Me._Popup_NFCe.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If

    End Sub

    ''' <summary>The CF-e (model 59) of the SAT: the popup shows the document it is given as its data.</summary>
    Private Sub Abre_Popup_CFe_SAT(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        If Me._Popup_CFe_SAT Is Nothing OrElse Me._Popup_CFe_SAT.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_CFe_SAT = New UC_Movimento_Popup_CFe_SAT With {.DataContext = Documento_Fiscal}

            Me._Popup_CFe_SAT.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Same reuse rule for the CF popup, opened for Modelo "2D".
    ''' </summary>
    Private Sub Abre_Popoup_CF(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        If Me._Popup_CF Is Nothing OrElse Me._Popup_CF.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_CF = New UC_Movimento_Popup_CF(Documento_Fiscal)

            Me._Popup_CF.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' Same reuse rule for the NM2 popup, opened for Modelo "02".
    ''' </summary>
    Private Sub Abre_Popoup_M2(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        If Me._Popup_NM2 Is Nothing OrElse Me._Popup_NM2.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_NM2 = New UC_Movimento_Popup_NM2(Documento_Fiscal)

            Me._Popup_NM2.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If

    End Sub

    Private Sub Abre_Popup_Outros(ByVal Documento_Fiscal As Movimento_Documentos_Fiscais)

        ' Every Modelo not matched above shares this single popup field.
        If Me._Popup_Outros Is Nothing OrElse Me._Popup_Outros.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Me._Popup_Outros = New UC_Movimento_Popup_Outros(Documento_Fiscal)

            Me._Popup_Outros.Mostrar(Me, Me.Listbox_Documentos_Fiscais, Nothing)

        End If


    End Sub

#End Region

End Class
