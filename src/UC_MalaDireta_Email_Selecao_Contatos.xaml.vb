' Opens a help popup when B_Ajuda_Mes_Aniversario is released and keeps it in dwn.
Imports System.Windows.Controls.Primitives

Public Class UC_MalaDireta_Email_Selecao_Contatos

    Inherits UserControl

    Public Property Tela_Pai As Tela_MalaDireta_Email_Selecao

    Private dwn As Ajuda_Mes_Aniversario_MalaDireta_Email

    Private Sub B_Ajuda_Mes_Aniversario_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Mes_Aniversario.MouseUp

        ' A new popup is built only when none exists or the previous one reports Fechado, so
        ' clicks while it is open are ignored.
        If dwn Is Nothing OrElse dwn.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            dwn = New Ajuda_Mes_Aniversario_MalaDireta_Email()
            dwn.Mostrar(Me, B_Ajuda_Mes_Aniversario, Nothing)
        End If


    End Sub
End Class
