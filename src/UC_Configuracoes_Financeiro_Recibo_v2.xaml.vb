''' <summary>
''' WPF user control that shows a help popup, anchored to its help button, when the mouse is
''' released over that button.
''' </summary>
Public Class UC_Configuracoes_Financeiro_Recibo_v2
    Inherits System.Windows.Controls.UserControl
    Public Sub New()

        ' Esta chamada é requerida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Private ghq As Ajuda_Valor_Restante
    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp
        ' A new popup is created only if none exists or the last one reports closed, so repeated
        ' clicks don't open duplicates.
        If ghq Is Nothing OrElse ghq.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechada Then
            ghq = New Ajuda_Valor_Restante
            ghq.Mostrar(Me, Me.B_Ajuda_Valor_Restante)
        End If

    End Sub
End Class
