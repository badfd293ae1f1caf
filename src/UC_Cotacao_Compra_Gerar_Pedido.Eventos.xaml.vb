Imports S9_Funcoes
Imports S9_Ambiente

''' <summary>
''' The order page of the quotation joined to its screen: the screen that holds it, the search of the entry
''' operation and the button that makes the order (Gerar_Pedido, in another file of this class), which only the Corporate
''' editions may use.
''' </summary>
Partial Public Class UC_Cotacao_Compra_Gerar_Pedido

    Private _Tela_Pai As Tela_Cotacao_Compra
    Public Property Tela_Pai As Tela_Cotacao_Compra
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Cotacao_Compra)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub Operacao_Busca_Clicou_Lupa(sender As System.Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Operacao_Busca.Clicou_Lupa
        Tela_Pai.Controlador_Cotacao.Detalhe_Operacao_Entrada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Entrada - Busca", Data_Prev,
        Nothing, Operacao_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New System.Windows.Thickness(200, 70, 200, 70),
        Operacao_Busca, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Com_Borda, Nothing, 0, True, True, True, "")
    End Sub

    Private Async Sub Button_Gerar_Pedido_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button_Gerar_Pedido.Click
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Atenção", "Essa função é exclusiva das versões Corporate.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "",
                           System.Windows.TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Tela_Pai.Controlador_Cotacao.Lista_Descricao_Sequencia.Clear()

        Await Gerar_Pedido()
    End Sub

    Private Sub Remover_Espera_Pai()
        Tela_Pai.Remove_Espera_Circular(Sub() Button_Gerar_Pedido.Focus())
    End Sub

End Class
