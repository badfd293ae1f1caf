' A history screen that closes with a 300 ms hide animation and raises Fechou_Tela from the hide
' callback. Both the back button and a plain Escape key take this same path.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.ComponentModel
Imports S9_Funcoes

Partial Public Class UC_Historico_Credito
    Inherits System.Windows.Controls.UserControl
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public Event Fechou_Tela()

#Region "Métodos"
    Private Sub B_Voltar_Historico_Click() Handles B_Voltar_Historico.Click
        Call Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub

#End Region

    Private Sub UC_Historico_Credito_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Dim Alt_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Alt) = ModifierKeys.Alt
        Dim Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        ' While Alt is held, WPF reports Key.System and puts the real key in SystemKey.
        Dim KeyEFetiva = If(e.Key = Key.System, e.SystemKey, e.Key)

        ' Escape combined with Ctrl or Alt is ignored and left unhandled.
        If Not Ctrl_Pressionado And Not Alt_Pressionado Then
            Select Case KeyEFetiva
                Case Key.Escape
                    e.Handled = True
                    Call B_Voltar_Historico_Click()
            End Select
        End If
    End Sub
End Class
