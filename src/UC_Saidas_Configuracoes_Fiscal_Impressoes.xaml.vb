' Opens the total taxes help pop-up when its button is released.
Imports JaltaRio_Funcoes
Imports System.Windows
Imports S9_Classes
Imports S9_Ambiente

Public Class UC_Saidas_Configuracoes_Fiscal_Impressoes
    Inherits System.Windows.Controls.UserControl

    Private ibb As Ajuda_Total_Impostos_Mensagem
    Private Sub B_Ajuda_Total_Impostos_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Total_Impostos.MouseUp

        ' A new pop-up is made only if none exists or the last one is closed, so clicks made while
        ' it is open do nothing.
        If IsNothing(ibb) OrElse ibb.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            ibb = New Ajuda_Total_Impostos_Mensagem
            ' posição da tela....
            ibb.Mostrar(Me, B_Ajuda_Total_Impostos, Nothing)
        End If
    End Sub


End Class
