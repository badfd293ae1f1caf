' Hosts a card-entry control on a screen for adding convenience, credit or debit card payments,
' all editing one card controller passed in by the caller. The constructor sets up the control,
' picks the header from the controller's account type and binds the total to the controller.
' Gravar and Voltar both hide the screen with an animation and then raise Fechou_Tela. Voltar
' clears the controller first and Gravar does not. Novo clears the controller so another card can
' be entered.
Imports S9_Funcoes.Mensagem
Imports S9_Ambiente.Formulario
Public Class Tela_Caixa_Movimento_Adicionar_Cartao_v2

#Region "Eventos"

    ''' <summary>
    ''' Raised from the hide-animation callback. Cancelou is True after Voltar or Escape, which
    ''' first clear the controller, and False after Gravar or F2, which leave its data in place.
    ''' </summary>
    Public Event Fechou_Tela(ByVal Cancelou As Boolean)

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Card-entry control built in the constructor and placed in Grid_Conteudo. Every handler
    ''' reaches the shared controller through its Controlador_Cartoes.
    ''' </summary>
    Private _UC_Cartao As CardBlockedScreen

#End Region

#Region "Construtores"

    Public Sub New(ByVal Controlador_Cartoes As S9_Classes.Classe_Formas_Recebimento_Pagamento_Parcela_Cartao_v2,
                   ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid)
        InitializeComponent()

        ' Initialize the Form Controller
        _UC_Cartao = New CardBlockedScreen(Controlador_Cartoes, Container_Raiz, Tela_Em_Si)
        _UC_Cartao.Controlador_Cartoes.Exibe_Cli_For = True
        _UC_Cartao.Exibe_Requisitar_Valor = False
        _UC_Cartao.Coluna_Tipo.Visibility = Visibility.Collapsed

        ' Debit also hides the installment count and value columns and the installment panel. Any
        ' other account type throws, so the screen can only be built for these three card types.
        Select Case Controlador_Cartoes.Tipo_Conta
            Case S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cart_o_de_Conv_nio
                Texto_Cabecalho_Rec.Text = "Adicionar Cartões de Convênio"
            Case S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cart_o_de_Cr_dito
                Texto_Cabecalho_Rec.Text = "Adicionar Cartões de Crédito"
            Case S9_Ambiente.Enumerador.Financeiro.Tipos_Conta.Cart_o_de_D_bito
                Texto_Cabecalho_Rec.Text = "Adicionar Cartões de Débito"
                _UC_Cartao.Coluna_Qtde_Parcelas.Visibility = Visibility.Collapsed
                _UC_Cartao.Coluna_Valor_Parcelas.Visibility = Visibility.Collapsed
                _UC_Cartao.Stack_Qtde_Parc.Visibility = Visibility.Collapsed
            Case Else
                Throw New InvalidOperationException("Tipo de Cartão inválido. Erro interno.")
        End Select
        ' One-way binding: Valor_Total follows the controller's Total_Formas_Contas as it changes
        ' and never writes back to it.
        Valor_Total.SetBinding(JaltaRioControls.JaltaRioTextBlockNumerico.ValorProperty,
                                      New Binding("Total_Formas_Contas") With {
                                           .Source = Controlador_Cartoes,
                                           .Mode = BindingMode.OneWay
                                       })
        Grid_Conteudo.Children.Add(_UC_Cartao)

    End Sub

#End Region

#Region "Manipuladores"

    ''' <summary>
    ''' Leaves the controller's data untouched and reports a non-cancelled close.
    ''' </summary>
    Private Sub B_Gravar_Click() Handles B_Gravar.Click

        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       RaiseEvent Fechou_Tela(False)
                                                                   End Sub, False, Nothing)
    End Sub

    ''' <summary>
    ''' Empties the controller for the next card and puts the cursor back in the client field.
    ''' </summary>
    Private Sub B_Novo_Click() Handles B_Novo.Click
        _UC_Cartao.Controlador_Cartoes.Limpar_Propriedades()
        _UC_Cartao.TextBox_Cliente_Cabecalho.Focus()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' Clearing happens before the hide, so a cancelled close leaves no entered cards in the
        ' controller.
        _UC_Cartao.Controlador_Cartoes.Limpar_Propriedades()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       RaiseEvent Fechou_Tela(True)
                                                                   End Sub, False, Nothing)
    End Sub

    ''' <summary>
    ''' Kept so that repeated clicks while the help popup is open do not stack new ones. A popup is
    ''' created only when none exists or the last one is closed.
    ''' </summary>
    Private _Ajuda_Cartao As Ajuda_Adicionar_Cartao
    Private Sub B_Ajuda_Adicionar_Cartao_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Adicionar_Cartao.MouseUp
        If _Ajuda_Cartao Is Nothing OrElse _Ajuda_Cartao.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            _Ajuda_Cartao = New Ajuda_Adicionar_Cartao
            _Ajuda_Cartao.Mostrar(Me, B_Ajuda_Adicionar_Cartao, Nothing)
        End If
    End Sub

#End Region

#Region "Atalhos Teclado"

    Private Sub Tela_Caixa_Movimento_Adicionar_Cartao_v2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and Case Else resets it, so only F2, F5 and Escape
        ' stop routing. Each shortcut focuses its button before calling the handler, so a text box
        ' being edited loses focus first. That is when a default WPF TextBox binding writes its
        ' value to the source.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                B_Gravar.Focus()
                B_Gravar_Click()
            Case Key.F5
                B_Novo.Focus()
                B_Novo_Click()
            Case Key.Escape
                B_Voltar.Focus()
                B_Voltar_Click()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Tela_Caixa_Movimento_Adicionar_Cartao_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Puts the cursor in the client field so typing can start as soon as the screen shows.
        _UC_Cartao.TextBox_Cliente_Cabecalho.Focus()
    End Sub

#End Region

End Class
