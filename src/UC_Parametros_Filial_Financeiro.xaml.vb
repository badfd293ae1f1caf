' Financial parameters section of the branch screen, whose help icon opens the repassed-cheque
' help popup.
Imports System.Windows.Input

Partial Public Class UC_Parametros_Filial_Financeiro

#Region "Propriedades"

    Public Property Tela_Pai() As Tela_Parametros_Filial

#End Region

    Dim Ajuda_Cheque_Repassado As Ajuda_Cheque_Repassado

    Private Sub B_Ajuda_Cheque_Repassado_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Cheque_Repassado.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not stack popups.
        If Me.Ajuda_Cheque_Repassado Is Nothing OrElse Me.Ajuda_Cheque_Repassado.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            Me.Ajuda_Cheque_Repassado = New Ajuda_Cheque_Repassado
            Me.Ajuda_Cheque_Repassado.Mostrar(Me, Me.B_Ajuda_Cheque_Repassado, Nothing)
        End If
    End Sub

End Class
