' Shows a product's quantity price ranges as a read-only list and opens a separate panel for
' editing them. The list is re-read from the parent screen's product controller whenever the
' control becomes visible. Editing needs a saved product.
Imports S9_Classes

Partial Public Class PriceRangeEditor
    Inherits System.Windows.Controls.UserControl

    Public Property Tela_Pai As Tela_ProdServ

    Private Sub Preco_Faixa_Qtde_Checked_Unchecked() Handles Preco_Faixa_Qtde.Unchecked, Preco_Faixa_Qtde.Checked
        ' The content grid is enabled only when the corporate flag is on and the box is checked;
        ' otherwise it stays disabled.
        Grid_Conteudo.IsEnabled = If(S9_Ambiente.Ambiente.Seguranca.Habilita_Corporate, Preco_Faixa_Qtde.IsChecked, False)
    End Sub

    ''' <summary>Shows the ranges stored for the product of the register (only shown here; they are edited in the range panel).</summary>
    Public Sub Atualizar_Faixas()
        ' Exits silently when the parent screen or its product controller is not yet set.
        If Tela_Pai Is Nothing OrElse Tela_Pai.Controlador_Produtos Is Nothing Then Exit Sub
        Dim Faixas = Tela_Pai.Controlador_Produtos.Controlador_Precos_Faixa_Qtde
        Faixas.Pesquisar(True)
        ' Clearing the DataContext first makes the bindings refresh, even though the same
        ' controller object is assigned again.
        Grid_Lista.DataContext = Nothing
        Grid_Lista.DataContext = Faixas
    End Sub

    Private Sub PriceRangeEditor_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible Then Atualizar_Faixas()
    End Sub

    ''' <summary>The ranges of a product already saved are edited in the range panel, over the register.</summary>
    Private Sub B_Alterar_Faixas_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Alterar_Faixas.Click
        ' A missing row or an Ordem of 0 counts as an unsaved product, so the dialog is shown and
        ' the panel is not opened.
        If Tela_Pai.Controlador_Produtos.Linha Is Nothing OrElse Tela_Pai.Controlador_Produtos.Linha.Ordem = 0 Then
            S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Grave o produto antes de informar as faixas de quantidade.", Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Nothing, B_Alterar_Faixas, Nothing, "", System.Windows.TextAlignment.Center, False, True, False)
            Exit Sub
        End If
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(New NewQuantityRangeControl(Tela_Pai, Me), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub


End Class
