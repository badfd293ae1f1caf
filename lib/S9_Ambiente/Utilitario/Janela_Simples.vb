Namespace Utilitario

    ''' <summary>
    ''' A plain window asking the user a yes/no question, for code that has no screen to host a
    ''' dialog.
    ''' </summary>
    Public Class Janela_Simples

        ''' <summary>True when the user answers Sim.</summary>
        Public Shared Function Pergunta(Mensagem As String, Optional Titulo As String = "Atenção") As Boolean
            Return System.Windows.MessageBox.Show(Mensagem, Titulo, System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes
        End Function

    End Class

End Namespace
