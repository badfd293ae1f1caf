' The members of the new tax burden window that its code-behind (Tela_Atualizar_Nova_Carga_Tributaria.xaml.vb)
' reads: the controller of the tax burden (its data context) and the close button it enables.
Partial Public Class Tela_Atualizar_Nova_Carga_Tributaria

    Public ReadOnly Property Controlador As New S9_Classes.Classe_Carga_Tributaria

    Public Sub New()
        InitializeComponent()
        DataContext = Controlador
    End Sub

    Private Sub B_Fechar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Fechar.Click
        Close()
    End Sub

End Class
