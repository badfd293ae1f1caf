Imports System.Threading.Tasks
Imports System.Windows

''' <summary>Shows a message and waits, without holding the caller, until it is closed.</summary>
Public Class Aguarde

    Public Shared Function Show(Titulo As String, Mensagem As String) As Task(Of MessageBoxResult)
        Return Application.Current.Dispatcher.InvokeAsync(Function() MessageBox.Show(Mensagem, Titulo, MessageBoxButton.OK, MessageBoxImage.Warning)).Task
    End Function

End Class
