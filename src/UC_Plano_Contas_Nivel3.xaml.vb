Imports System.Windows.Input

Public Class UC_Plano_Contas_Nivel3
    Inherits System.Windows.Controls.UserControl

    Public Sub New()
        ' Esta chamada é exigida pelo concepção do Windows Form.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    ''' <summary>
    ''' Disabled controls receive no mouse input, so the Tipo binding decides whether this popup can
    ''' open.
    ''' </summary>
    Private Sub B_Ajuda_Juros_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Juros.MouseUp
        Dim Tela_Ajuda As New Ajuda_Juros_Plano_Contas
        Tela_Ajuda.Mostrar(Me, Me.B_Ajuda_Juros, Nothing)
    End Sub

End Class
