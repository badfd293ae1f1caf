''' <summary>
''' Lists, next to the swap button of a movement screen, the errors that stopped the swap of the
''' movement's operation (one line per error, as the error writes itself).
''' </summary>
Public Class TrocaOperacaoErroTela

    Public Sub New(Tela_Pai As FrameworkElement, Erros As IEnumerable)

        InitializeComponent()

        Lista_Erros.ItemsSource = Erros

    End Sub

End Class
