''' <summary>The program's message box for a message of a kind (Enum_Classe_Mensagem) with its title.</summary>
Public Class Classe_Mensagem

    ''' <summary>The kinds of message: Lambo tells that an operation succeeded.</summary>
    Public Enum Enum_Classe_Mensagem
        Lambo
    End Enum

    Public Shared Sub Show(Mensagem As String, Titulo As String, Tipo As Enum_Classe_Mensagem)
        System.Windows.MessageBox.Show(Mensagem, Titulo, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
    End Sub

End Class
