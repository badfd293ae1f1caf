' Hosts a cheque-entry control on a screen for adding cash or post-dated cheques, all editing one
' cheque controller passed in by the caller. The constructor sets up the control and the
' controller's permissions, clears the controller and binds the total to it. Gravar and Voltar
' hide the screen with an animation and then raise Fechou_Tela. Voltar clears the controller
' first. Novo clears it while keeping the control's persistent data.
Imports S9_Funcoes.Mensagem
Public Class Tela_Caixa_Movimento_Adicionar_Cheque_v2
    Private _UC_Cheques As ChequeReceiptControl

    ''' <summary>
    ''' Raised from the hide-animation callback. Cancelou is True after Voltar or Escape, which
    ''' first clear the controller, and False after Gravar or F2, which keep its data.
    ''' </summary>
    Public Event Fechou_Tela(ByVal Cancelou As Boolean)

    ''' <summary>
    ''' Cheque_Pre picks the title and whether the installment section is shown. Menu_Pai is only
    ''' handed on to the control.
    ''' </summary>
    Public Sub New(ByVal Controlador_Cheques As S9_Classes.Classe_Formas_Recebimento_Pagamento_Parcela_Cheque_v2,
                   ByVal Container_Raiz As Grid, ByVal Container_Desabilitar As Grid,
                   Optional ByVal Cheque_Pre As Boolean = False, Optional ByVal Menu_Pai As JaltaRioControls.JaltaRioMenu_Principal = Nothing)
        InitializeComponent()

        ' Title Change
        If Cheque_Pre Then
            Texto_Cabecalho_Rec.Text = "Adicionar Cheques Pré"
        Else
            Texto_Cabecalho_Rec.Text = "Adicionar Cheques (À Vista)"
        End If


        _UC_Cheques = New ChequeReceiptControl(Controlador_Cheques, Container_Raiz, Tela_Em_Si, Menu_Pai)
        _UC_Cheques.Controlador_Cheques.Permite_Alterar_Intervalo = True
        _UC_Cheques.Controlador_Cheques.Permite_Cheque_Cliente = True
        _UC_Cheques.Controlador_Cheques.Permite_Cheque_Parcelamento = True
        _UC_Cheques.Exibe_Parcelamento = Cheque_Pre
        _UC_Cheques.Exibe_Requisitar_Valor = False
        _UC_Cheques.Exibe_Codigo_Barras_Divisao = False
        _UC_Cheques.Width = 640
        ' Clearing after the permissions are set means the screen always opens empty, even if the
        ' caller's controller already held cheque data.
        _UC_Cheques.Controlador_Cheques.Limpar_Propriedades()
        _UC_Cheques.Coluna_Fornecedor.Visibility = Visibility.Visible

        _UC_Cheques.Label_Cliente.Pinavel = True
        _UC_Cheques.Label_Banco.Pinavel = True


        ' One-way binding: Valor_Total tracks the controller's Total_Formas_Contas and never
        ' writes back.
        Valor_Total.SetBinding(JaltaRioControls.JaltaRioTextBlockNumerico.ValorProperty,
                                      New Binding("Total_Formas_Contas") With {
                                           .Source = Controlador_Cheques,
                                           .Mode = BindingMode.OneWay
                                       })

        Grid_Conteudo.Children.Add(_UC_Cheques)

    End Sub

#Region "Botões"

    Private Sub B_Gravar_Click() Handles B_Gravar.Click
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       RaiseEvent Fechou_Tela(False)
                                                                   End Sub, False, Nothing)
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' Mantem alguns dados e limpa os demais
        _UC_Cheques.Guarda_Dados_Persistentes()
        _UC_Cheques.Controlador_Cheques.Limpar_Propriedades()
        _UC_Cheques.Retorna_Dados_Persistentes()
        _UC_Cheques.TextBox_Cliente_Cabecalho.Focus()
    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Clearing before the hide means a cancelled close leaves no entered cheques in the
        ' controller.
        _UC_Cheques.Controlador_Cheques.Limpar_Propriedades()
        S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                                       RaiseEvent Fechou_Tela(True)
                                                                   End Sub, False, Nothing)
    End Sub


#End Region

#Region "Atalhos Teclado"

    Private Sub Tela_Caixa_Movimento_Adicionar_Cheque_v2_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Only F2, F5 and Escape are marked handled; other keys keep routing unchanged. Focusing
        ' the button first takes focus off any text box being edited, so its default LostFocus
        ' binding updates before the handler runs.
        Select Case e.Key
            Case Key.F2
                B_Gravar.Focus()
                B_Gravar_Click()
                e.Handled = True
            Case Key.F5
                B_Novo.Focus()
                B_Novo_Click()
                e.Handled = True
            Case Key.Escape
                B_Voltar.Focus()
                B_Voltar_Click()
                e.Handled = True
        End Select

    End Sub

    Private Sub Tela_Caixa_Movimento_Adicionar_Cheque_v2_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Starts the cursor in the client field when the screen loads.
        _UC_Cheques.TextBox_Cliente_Cabecalho.Focus()
    End Sub

#End Region

End Class
