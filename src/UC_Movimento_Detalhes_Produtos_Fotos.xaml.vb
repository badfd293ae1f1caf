' User control that raises Clicou_Voltar, with no arguments, when its back button is clicked or
' Escape is pressed, leaving navigation to whoever handles the event.
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Movimento_Detalhes_Produtos_Fotos
    Public Event Clicou_Voltar()

#Region "Clicou_Voltar_Tela_Anterior"

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        RaiseEvent Clicou_Voltar()
    End Sub

#End Region

#Region "Teclado"

    Private Sub UC_Saidas_Detalhes_Produtos_Fotos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                ' Marking Escape handled stops it bubbling on to parent elements after the control
                ' asks to go back.
                e.Handled = True
                RaiseEvent Clicou_Voltar()
        End Select
    End Sub

#End Region

    Private Sub UC_Saidas_Detalhes_Produtos_Fotos_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' Focus inside the control lets key presses reach its KeyDown handler.
        B_Voltar.Focus()
    End Sub
End Class
