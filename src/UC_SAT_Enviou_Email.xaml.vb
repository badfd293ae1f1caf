Imports S9_Funcoes

''' <summary>
''' Tells that the SAT (or NFC-e) document was sent by e-mail and to which addresses. OK ends the
''' sending (Fechou_Tela with False: the addresses can no longer be changed); "Enviar para outro
''' e-mail" lets the user change the addresses and send again (Fechou_Tela with True).
''' </summary>
Public Class UC_SAT_Enviou_Email

    Public Event Fechou_Tela(Pode_Modificar As Boolean)

    Public Sub New(Controlador_SAT As Object, Text_Emails As UIElement, Lista_Emails As IEnumerable, Enviou As Boolean, NFCe As Boolean,
                   Container_Raiz As Panel, Tela_Em_Si As UIElement)

        InitializeComponent()

        Titulo.Text = If(NFCe, "NFC-e", "Cupom SAT") & If(Enviou, " enviado por e-mail para:", " não foi enviado por e-mail.")
        Lista_Enviados.ItemsSource = Lista_Emails

    End Sub

    Private Sub B_OK_Click() Handles B_OK.Click
        Fechar(False)
    End Sub

    Private Sub B_Outro_Email_Click() Handles B_Outro_Email.Click
        Fechar(True)
    End Sub

    Private Sub Fechar(Pode_Modificar As Boolean)
        Modulo_Animacoes.Ocultar_Tela(Me, CallBack:=Sub() RaiseEvent Fechou_Tela(Pode_Modificar))
    End Sub

    Private Sub UC_SAT_Enviou_Email_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape OrElse e.Key = Key.Enter Then
            e.Handled = True
            Fechar(False)
        End If
    End Sub

End Class
