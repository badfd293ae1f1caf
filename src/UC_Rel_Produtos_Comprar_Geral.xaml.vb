' Clears the error and warning messages on the Dtp_De picker whenever the Dtp_Ate picker's
' selected date changes.
Imports System.Windows.Markup
Imports JaltaRioControls.uUtilidades
Public Class UC_Rel_Produtos_Comprar_Geral
#Region "Métodos"
    ''' <summary>
    ''' UserControl com os dados da aba geral
    ''' </summary>
#End Region

#Region "Eventos"
    Private Sub Dtp_Ate_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Dtp_Ate.Data_Selecionada_Changed

        ' A warning shown without an error is left untouched.
        If Not String.IsNullOrEmpty(Dtp_De.Mensagem_Erro) Then
            Dtp_De.Mensagem_Erro = ""
            Dtp_De.Mensagem_Atencao = ""
        End If

    End Sub

#End Region

End Class
