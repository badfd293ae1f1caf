''' <summary>Plain message box of the program, for messages shown outside any screen's own dialogs.</summary>
Public Module JaltaRioMessageBox

    Public Function Show(Mensagem As String, Optional Titulo As String = "") As MessageBoxResult
        Return MessageBox.Show(Mensagem, Titulo, MessageBoxButton.OK, MessageBoxImage.Information)
    End Function

End Module
