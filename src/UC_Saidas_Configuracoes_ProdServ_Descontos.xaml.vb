' Opens an Ajuda_Ajustar_Desconto popup beside B_Ajuda_Ajustar_Desconto when the button is
' released, and keeps the last popup in ibe.
Imports System.Windows.Input
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados

Public Class UC_Saidas_Configuracoes_ProdServ_Descontos

    Private ibe As Ajuda_Ajustar_Desconto

    Private Sub B_Ajuda_Ajustar_Desconto_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Ajustar_Desconto.MouseUp
        ' A new popup is made only when none exists or the old one reports Indefinida, so repeated
        ' clicks never stack popups.
        If ibe Is Nothing OrElse ibe.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Indefinida Then
            ibe = New Ajuda_Ajustar_Desconto
            ibe.Mostrar(Me, B_Ajuda_Ajustar_Desconto, Nothing)
        End If
    End Sub

End Class
