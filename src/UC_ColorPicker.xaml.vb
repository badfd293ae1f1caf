' Provides a colour-picking screen that reports its outcome only through two events. Confirming
' raises Selecionou with the chosen colour as text. Going back raises Cancelou. Each event is
' raised from the callback passed to Ocultar_Tela. Keyboard shortcuts map F2 to confirm and Escape
' to back, while F5 and F11 are swallowed.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports S9_Funcoes.Modulo_Animacoes

Public Class UC_ColorPicker

    '================================================================================================
    ' Eventos de Retorno
    '================================================================================================
    Public Delegate Sub SelecionouEventHandler(ByVal Cor_Selecionada As String)
    Public Event Selecionou As SelecionouEventHandler

    Public Delegate Sub CancelouEventHandler()
    Public Event Cancelou As CancelouEventHandler

    Private Sub UC_ColorPicker_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Gives keyboard focus to the confirm button when the screen loads.
        B_Selecionar_Cor.Focus()
    End Sub

    Private Sub B_Selecionar_Cor_Click() Handles B_Selecionar_Cor.Click

        ' With no colour picked, the click does nothing and no event is raised.
        If Color_Picker.Cor_Selecionada = Nothing Then Exit Sub

        Ocultar_Tela(Me, 200, 0, True,
                  Sub()
                      RaiseEvent Selecionou(Color_Picker.Cor_Selecionada.ToString)
                  End Sub, False, Nothing)

    End Sub

    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        Ocultar_Tela(Me, 200, 0, True,
                  Sub()
                      RaiseEvent Cancelou()
                  End Sub, False, Nothing)

    End Sub

    Private Sub UC_ColorPicker_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Select Case e.Key
            Case Key.F2
                If B_Selecionar_Cor.IsEnabled Then
                    e.Handled = True
                    ' Shortcuts call the click handlers directly, so each key works only while its
                    ' button is enabled.
                    B_Selecionar_Cor_Click()
                End If
            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    e.Handled = True
                    B_Voltar_Click()
                End If
            Case Key.F5, Key.F11
                ' F5 and F11 are marked handled so they go no further up the element tree.
                e.Handled = True
            Case Else
        End Select

    End Sub

End Class
