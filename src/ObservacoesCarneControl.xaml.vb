Imports S9_Funcoes

''' <summary>
''' Asks for the observation of a customised booklet print. Confirmou tells the movement screen
''' to go on to the layout search (which returns the focus here); Voltar closes the panel.
''' </summary>
Public Class ObservacoesCarneControl

    Public Event Confirmou()

    Public Sub New()

        InitializeComponent()

    End Sub

    Private Sub B_Confirmar_Click(sender As Object, e As RoutedEventArgs) Handles B_Confirmar.Click
        RaiseEvent Confirmou()
    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        Modulo_Animacoes.Ocultar_Tela(Me)
    End Sub

    Private Sub ObservacoesCarneControl_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.F2
                e.Handled = True
                RaiseEvent Confirmou()
            Case Key.Escape
                e.Handled = True
                Modulo_Animacoes.Ocultar_Tela(Me)
        End Select
    End Sub

End Class
