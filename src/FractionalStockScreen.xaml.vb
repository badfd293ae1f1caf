' For an existing row, warns that movements with fractional quantity exist when the fraction
' option is being cleared. It also shows dialogs over the register at a chosen size.
Imports System.Windows
Imports S9_Funcoes

Partial Public Class FractionalStockScreen

    Private Async Function Verificar_Movimentacoes_Fracionadas() As Task
        ' New rows are skipped, so they get no wait animation and no query.
        If Not _Controlador.Linha_Nova Then
            Dim Espera As New Espera_Circular()
            ' A circular wait animation covers the screen while the controller checks movements by
            ' the row's Ordem.
            Await Modulo_Animacoes.Exibir_TelaAsync(Espera, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, True, Nothing)
            If Await _Controlador.Existem_Movimentacoes_Fracionadas(_Controlador.Linha.Ordem) Then
                Await Dialogo.ExibirAsync(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Existem movimentações com quantidade fracionada para esse produto e, ao desmarcar essa opção, algumas telas poderão apresentar diferenças entre a quantidade movimentada e a exibida.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            End If
            ' The warning dialog is awaited before this, so the animation is hidden only after it
            ' closes, whether or not the warning appeared.
            Await Modulo_Animacoes.Ocultar_TelaAsync(Espera, 300, 0, True, False, Fracionar_Permitido)
        End If
    End Function

    ''' <summary>Shows a message over the register in the size asked; FocoRetorno gets the focus back when it is closed.</summary>
    Private Sub MostrarDialogo(Tela_Raiz As UIElement, Tela_Em_Si As UIElement, Titulo As String, Mensagem As String,
                               Optional tamanho As Tamanhos_Dialogo_Modal = Tamanhos_Dialogo_Modal.Medio, Optional FocoRetorno As Object = Nothing)
        ' Named arguments leave every other dialog parameter at its default.
        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, Titulo, Mensagem, Tamanho:=tamanho, Retorno_Foco:=FocoRetorno)
    End Sub

End Class
