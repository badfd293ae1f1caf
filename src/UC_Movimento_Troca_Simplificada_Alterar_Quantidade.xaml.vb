' Lets the user lower the quantity of one entry item on the simplified exchange screen, then hides
' the panel and returns focus to a given control. The constructor binds the item as DataContext.
' Confirm checks the new value against the current quantity and against zero, and shows a dialog
' and a field error when a check fails. Otherwise it writes the quantity and hands the hide
' animation a callback that refreshes taxes, totals and traded-product values on the parent's
' movement controller. F2 and Escape route to Confirm and Cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Telas.Tela_Troca_Simplificada
Imports S9_Telas.UC_Movimento_Troca_Simplificada
Imports JaltaRioControls

Public Class UC_Movimento_Troca_Simplificada_Alterar_Quantidade

    ''' <summary>
    ''' Parent screen whose movement controller is recalculated and notified after a confirmed
    ''' change.
    ''' </summary>
    Private _Tela_Pai As Tela_Troca_Simplificada
    ''' <summary>
    ''' Control that regains focus when the panel hides, whether the user confirms or cancels.
    ''' </summary>
    Private _Retorno_Foco As Control
    Private _Item_Atual As Movimento_Item_Entrada
    Public ReadOnly Property Item_Atual As Movimento_Item_Entrada
        Get
            Return _Item_Atual
        End Get
    End Property

    Sub New(ByVal Tela_Pai As Tela_Troca_Simplificada, ByVal Item As Movimento_Item_Entrada, ByVal Retorno_Foco As Control)
        InitializeComponent()
        _Item_Atual = Item
        _Retorno_Foco = Retorno_Foco
        _Tela_Pai = Tela_Pai
        Me.DataContext = Item
    End Sub

    Private Sub B_Confirmar_Click() Handles B_Confirmar.Click

        ' Quantity before the edit. If the item holds 5, entering 6 is rejected here, while 5 or
        ' less passes.
        Dim Quantidade_Antiga As Decimal = Item_Atual.Quantidade

        If Nova_Quantidade.Valor > Quantidade_Antiga Then

            Dim Msg_Erro As String = "A nova quantidade não pode ser superior ao atual."

            Dialogo.Exibir(Tela_Raiz, Me.Tela_em_Si,
                           "Atenção",
                           Msg_Erro,
                           Nothing, Nothing, False, "",
                           S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno_CENTER, Nothing, Nova_Quantidade,
                           Nothing, "", TextAlignment.Center, False, True, False)
            ' The error is also set on the field, so it stays marked after the dialog closes.
            Nova_Quantidade.Mensagem_Erro = Msg_Erro

            Exit Sub

        End If

        ' The variable is reused as zero for the second comparison.
        Quantidade_Antiga = 0

        If Nova_Quantidade.Valor = Quantidade_Antiga Then

            Dim Msg_Erro As String = "A nova quantidade não pode ser zero."

            Dialogo.Exibir(Tela_Raiz,
                           Me.Tela_em_Si,
                           "Atenção",
                           Msg_Erro,
                           Nothing, Nothing, False, "",
                           S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno_CENTER,
                           Nothing,
                           Nova_Quantidade,
                           Nothing, "", TextAlignment.Center, False, True, False)
            Nova_Quantidade.Mensagem_Erro = Msg_Erro

            Exit Sub
        End If

        ' The quantity is written before the hide call, so the recalculation in the callback sees
        ' the new value.
        Item_Atual.Quantidade = Nova_Quantidade.Valor

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                             _Retorno_Foco.Focus()
                                                             ' Finds the entry controller whose list of
                                                             ' non-deleted items holds this item.
                                                             Dim Controlador = _Tela_Pai.Controlador_Movimento.Controladores_Entrada.FirstOrDefault(Function(x) x.Controlador_Itens.Lista_Sem_Excluidos.Contains(Item_Atual))
                                                             ' Item taxes are reconfigured first, then that
                                                             ' controller's totals, then the traded-products
                                                             ' value across the movement.
                                                             Controlador.Controlador_Itens.Configurar_Impostos_Itens()
                                                             Controlador.Calcula_Campos_Totalizadores(Nothing)
                                                             _Tela_Pai.Controlador_Movimento.Calcular_Valor_Produtos_Trocados()
                                                             ' Raises change notifications so views bound to the
                                                             ' returned list and the traded totals refresh.
                                                             _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
                                                             _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
                                                             _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Maximo_Casas_Decimais_Produtos_Trocados")
                                                             _Tela_Pai.Controlador_Movimento.Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")

                                                         End Sub, False, Nothing)

    End Sub

    ''' <summary>
    ''' Cancel leaves the item's quantity unchanged and only hides the panel and restores focus.
    ''' </summary>
    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()
                                                             _Retorno_Foco.Focus()
                                                         End Sub, False, Nothing)

    End Sub

    Private Sub UC_Moviento_Troca_Simplificada_Alterar_Quantidade_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front and reset under Case Else, so keys other than F2 and Escape keep
        ' routing.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

                ' The shortcut runs only while the button is enabled. Focusing the button first
                ' takes focus off the quantity field before the click logic runs.
                If B_Confirmar.IsEnabled Then
                    B_Confirmar.Focus()
                    B_Confirmar_Click()
                End If

            Case Key.Escape

                If Me.B_Cancelar.IsEnabled Then
                    Me.B_Cancelar.Focus()
                    B_Cancelar_Click()
                End If

            Case Else
                e.Handled = False

        End Select


    End Sub

    Private Sub UC_Moviento_Troca_Simplificada_Alterar_Quantidade_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The static flag keeps the initial focus move to the first Loaded event, even if Loaded
        ' fires again.
        Static Once As Boolean
        If Once Then Exit Sub
        Once = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

End Class
