' Overlay that asks whether to print and hands back the answer as an awaitable Task(Of Boolean).
' Chamar_Tela_Demonstrativoo creates a new instance bound to the given controller and awaits
' Exibir, which shows it with animation and returns a TaskCompletionSource task. Imprimir
' completes that task with True and Cancelar with False, and F2 and Escape go through the same two
' handlers.
Imports S9_Funcoes
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class UC_Financeiro_Impressao_Boleto
    ''' <summary>
    ''' Created anew in each Exibir call, and completed by whichever handler runs; SetResult throws
    ''' if the task has already been completed.
    ''' </summary>
    Private _Task As TaskCompletionSource(Of Boolean)

    Private Function Exibir(ByVal Tela_Raiz As Grid,
                            ByVal Tela_Em_Si As Grid) As Task(Of Boolean)

        _Task = New TaskCompletionSource(Of Boolean)

        Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True,
                                     Sub()
                                         ' Callback handed to Exibir_Tela that moves focus into
                                         ' this control, where KeyDown can receive Escape and F2.
                                         Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                     End Sub, Nothing, True, Nothing)

        Return _Task.Task
    End Function

    Public Shared Async Function Chamar_Tela_Demonstrativoo(Tela_Raiz As Grid,
                                                            Tela_Em_Si As Grid,
                                                            ByVal Controlador As Classe_Controle_Texto_Boleto) As Task(Of Boolean)

        Dim Nova_Tela As UC_Financeiro_Impressao_Boleto = New UC_Financeiro_Impressao_Boleto

        ' Its bindings read and write the controller, whose Texto is later sent to the generator.
        Nova_Tela.DataContext = Controlador

        Return Await Nova_Tela.Exibir(Tela_Raiz, Tela_Em_Si)
    End Function


    Private Sub UC_Financeiro_Impressao_Boleto_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            ' Focus moves to the button and then the same handler as a click runs; marking the
            ' event handled stops further processing of the key.
            Cancelar.Focus()
            Cancelar_Click()

            e.Handled = True
        ElseIf e.Key = Key.F2 Then
            Imprimir.Focus()
            Imprimir_Click()

            e.Handled = True
        End If
    End Sub

    Private Sub Imprimir_Click() Handles Imprimir.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

        ' Completing with True lets the awaiting Imprimir_Boleto continue into generation while
        ' the hide animation runs.
        _Task.SetResult(True)
    End Sub

    Private Sub Cancelar_Click() Handles Cancelar.Click
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

        _Task.SetResult(False)
    End Sub

End Class
