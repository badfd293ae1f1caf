' Binds F2 to clicking B_Confirmar and Escape to clicking B_Voltar, each only while that button is
' enabled and visible, and on load moves keyboard focus forward from Grid_Host.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Tela_Shell_Layouts_Saida
    ''' <summary>
    ''' Aceita KeyDown porque KeyUp bate nos botões
    ''' </summary>
    Private Sub Tela_Shell_Layouts_Saida_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and only the Else branch releases it, so F2 and
        ' Escape are consumed even when their button is disabled or hidden.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Confirmar.IsEnabled = True AndAlso B_Confirmar.IsVisible = True Then
                    B_Confirmar.Focus()
                    B_Confirmar.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent, B_Confirmar))
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled = True AndAlso B_Voltar.IsVisible = True Then
                    B_Voltar.Focus()
                    B_Voltar.RaiseEvent(New RoutedEventArgs(Primitives.ButtonBase.ClickEvent, B_Voltar))
                End If
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Shell_Layouts_Saida_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Grid_Host.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub
End Class
