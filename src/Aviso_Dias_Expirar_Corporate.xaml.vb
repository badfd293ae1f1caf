' Window that binds to itself so its XAML can read the Dias property; OK closes it.
Imports System.Windows.Threading

Public Class Aviso_Dias_Expirar_Corporate
    Public Property Dias As Integer
    Private Sub B_Ok_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles B_Ok.Click

        Me.Close()

    End Sub

    Public Sub New()

        InitializeComponent()

        Me.DataContext = Me

    End Sub

End Class
