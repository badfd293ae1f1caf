' Code-behind for the contacts information control; it only builds its XAML-defined content.
Partial Public Class UC_Informacoes_Contatos

    Public Sub New()
        InitializeComponent()

    End Sub

End Class
