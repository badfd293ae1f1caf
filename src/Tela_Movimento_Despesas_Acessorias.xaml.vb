' Lets the user enter an accessory expense on the movement of the parent screen through controls
' bound directly to its Controlador_Movimento. Confirming recalculates item taxes and screen
' totals from the line, then hides the box and gives focus back to the control the caller passed
' in. Voltar only hides and restores focus; it runs no recalculation. F2 and Escape trigger the
' two buttons while they are enabled.
Imports S9_Funcoes

Partial Public Class Tela_Movimento_Despesas_Acessorias

    Private _Retorno_Foco As System.Windows.Controls.Control
    Private _Tela_Pai As ITela_Movimento

    Public Sub New(ByVal Retorno_Foco As System.Windows.Controls.Control, ByVal Tela_Pai As ITela_Movimento)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        _Retorno_Foco = Retorno_Foco
        _Tela_Pai = Tela_Pai
        ' The box edits the movement of the screen that opened it (Linha.Despesa_Acessoria).
        DataContext = Tela_Pai.Controlador_Movimento

    End Sub

#Region "Eventos"

    Private Sub Button_Confirmar_Valor_Click() Handles Button_Confirmar_Valor.Click
        Confirmar_Despesa()
    End Sub

    Private Async Sub Confirmar_Despesa()

        ' The amount reaches Linha.Despesa_Acessoria through the XAML binding on each keystroke,
        ' so taxes are recalculated from the value already on the line.
        ConfigureItemTaxes()
        ' Hiding starts only after the recalculation has finished, since both calls run
        ' synchronously before it.
        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf RestoreFocus, False, Nothing)

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        Call S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, AddressOf RestoreFocusOnHide, False, Nothing)
    End Sub

    Private Sub Tela_Despesas_Acessorias_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled by default and reset only for unlisted keys, so other keys keep their
        ' normal behaviour.
        e.Handled = True

        Select Case e.Key

            Case System.Windows.Input.Key.F2

                If Button_Confirmar_Valor.IsEnabled = True Then

                    Call Button_Confirmar_Valor_Click()

                End If

            Case System.Windows.Input.Key.Escape

                If Button_Voltar.IsEnabled = True Then

                    Call Button_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Tela_Despesas_Acessorias_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        ' Per-instance flag; focus moves to the first field only on the first Loaded.
        Static FoiCarregada As Boolean = False

        If FoiCarregada = True Then

            Exit Sub

        End If

        FoiCarregada = True

        Dim MoveFocusParaDespesas As New System.Windows.Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next)
        Me.MoveFocus(MoveFocusParaDespesas)

    End Sub

#End Region

#Region "Call Backs"

    ''' <summary>
    ''' Item taxes are configured before totals are loaded, so the totals use the recalculated
    ''' taxes.
    ''' </summary>
    Private Sub ConfigureItemTaxes()
        _Tela_Pai.Controlador_Movimento.Controlador_Itens.Configurar_Impostos_Itens()
        _Tela_Pai.Controlador_Movimento.Carregar_Totais_Tela_Movimento()
    End Sub

    Private Sub RestoreFocus()
        _Retorno_Foco.Focus()
    End Sub

    Private Sub RestoreFocusOnHide()

        _Retorno_Foco.Focus()

    End Sub

#End Region

End Class
