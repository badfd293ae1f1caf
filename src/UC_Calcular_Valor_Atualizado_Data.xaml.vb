' Adds keyboard and focus handling to a user control that keeps a Tela_Pai reference set from
' outside. F2 runs the confirm button's click handler only while that button is enabled, Escape is
' swallowed, and focus moves forward once, on the first load.
Imports System.Windows.Input

Partial Public Class UC_Calcular_Valor_Atualizado_Data

#Region "Definicoes"
    Public Property Tela_Pai As Tela_Cobranca_Manutencao
#End Region

    Private Sub B_Confirmar_Atualizar_Data_Click() Handles B_Confirmar_Atualizar_Data.Click

    End Sub

    Private Sub UC_Calcular_Valor_Atualizado_Data_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles MyBase.KeyDown

        ' Marks every key as handled up front, so only keys that fall to Case Else bubble further,
        ' and F2 and Escape stop here.
        e.Handled = True

        Select Case e.Key

            Case Key.F2 'Gravar 
                If B_Confirmar_Atualizar_Data.IsEnabled Then
                    B_Confirmar_Atualizar_Data_Click()
                End If
            Case Key.Escape 'Sair da Tela 
            Case Else
                e.Handled = False
        End Select

    End Sub

#Region "Carrega campos"
    Private Sub UC_Calcular_Valor_Atualizado_Data_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Static keeps the flag across calls, so focus moves only on the first Loaded event and
        ' not when the control is loaded again.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub

        Carregado = True

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub
#End Region

End Class
