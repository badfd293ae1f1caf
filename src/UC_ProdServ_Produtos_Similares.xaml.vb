' Closes this control when Voltar is clicked by handing itself to Ocultar_Tela with fixed
' arguments.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports S9_Funcoes

Public Class UC_ProdServ_Produtos_Similares

    Private Sub Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Voltar.Click
        Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

End Class
