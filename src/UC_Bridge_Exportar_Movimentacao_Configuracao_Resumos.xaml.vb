' On mouse release over either help button, this code creates the matching help popup and shows it
' through Mostrar, passing this control and that button. Each button has its own popup field, so
' the two popups are tracked separately.
Imports System.Windows.Input

Public Class UC_Bridge_Exportar_Movimentacao_Configuracao_Resumos
    Dim Tela_Ajuda_Mov_Prod As Tela_Ajuda_Mov_Resumo_Prod
    Dim Tela_Ajuda_Mov_Serv As Tela_Ajuda_Mov_Resumo_Serv

    Private Sub B_Ajuda_Mov_Prod_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Mov_Prod.MouseUp
        ' A new popup is created only when none exists or the last one is hidden (Oculta), so
        ' clicking again while one is showing does nothing.
        If Tela_Ajuda_Mov_Prod Is Nothing OrElse _
           Tela_Ajuda_Mov_Prod.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculta Then
            Tela_Ajuda_Mov_Prod = New Tela_Ajuda_Mov_Resumo_Prod
            Tela_Ajuda_Mov_Prod.Mostrar(Me, B_Ajuda_Mov_Prod, Nothing)
        End If
    End Sub
    Private Sub B_Ajuda_Mov_Serv_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Mov_Serv.MouseUp
        If Tela_Ajuda_Mov_Serv Is Nothing OrElse _
           Tela_Ajuda_Mov_Serv.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Oculta Then
            Tela_Ajuda_Mov_Serv = New Tela_Ajuda_Mov_Resumo_Serv
            Tela_Ajuda_Mov_Serv.Mostrar(Me, B_Ajuda_Mov_Serv, Nothing)
        End If
    End Sub
End Class
