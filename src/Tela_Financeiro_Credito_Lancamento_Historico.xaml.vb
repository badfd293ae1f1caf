' Lets the user leave this screen with the back button or a bare Escape key; both routes run the
' same exit method, which passes Ocultar_Tela a callback that raises Fechou_Tela.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports S9_Funcoes
Imports S9_Classes

Partial Public Class Tela_Financeiro_Credito_Lancamento_Historico

#Region "Eventos e Delegates da Classe"
    'avisa que a tela foi fechada
    Public Event Fechou_Tela()
#End Region

#Region "Eventos da Classe"
    'controla eventos de teclado
    Private Sub UC_Historico_Credito_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Dim Alt_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        ' With Alt held, WPF reports Key.System and puts the real key in SystemKey, so this reads
        ' the actual key in both cases.
        Dim Tecla As Key = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' Escape counts only with neither Ctrl nor Alt held, so Ctrl+Esc or Alt+Esc are ignored
        ' here.
        If Not Ctrl_Pressionado And Not Alt_Pressionado Then
            Select Case Tecla
                Case Key.Escape
                    ' Marking the key handled stops other handlers from also acting on this
                    ' Escape.
                    e.Handled = True
                    Call B_Voltar_Historico_Click()
            End Select
        End If
    End Sub
#End Region

#Region "Metodos da Classe"
    'efetua a saida da tela
    Private Sub B_Voltar_Historico_Click() Handles B_Voltar_Historico.Click
        ' Fechou_Tela is raised only through this callback, not directly here.
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub
#End Region

End Class
