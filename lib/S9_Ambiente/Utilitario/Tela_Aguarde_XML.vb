Imports System.Windows
Imports System.Windows.Controls

Namespace Utilitario

    ''' <summary>
    ''' A small window telling the user to wait while fiscal XML files are sent or processed. It is
    ''' shown by the process and removed with Remove_Invoke from any thread when the work ends.
    ''' </summary>
    Public Class Tela_Aguarde_XML

        Private Shared _Janela As Window

        Public Shared Sub Exibir(Optional Mensagem As String = "Aguarde, processando os arquivos XML...")
            If _Janela IsNot Nothing Then Exit Sub
            _Janela = New Window With {
                .Content = New TextBlock With {.Text = Mensagem, .Margin = New Thickness(20)},
                .SizeToContent = SizeToContent.WidthAndHeight,
                .WindowStyle = WindowStyle.ToolWindow,
                .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                .Topmost = True,
                .ShowInTaskbar = False,
                .ResizeMode = ResizeMode.NoResize}
            _Janela.Show()
        End Sub

        ''' <summary>Closes the window, on the thread that owns it; nothing happens when none is shown.</summary>
        Public Shared Sub Remove_Invoke()
            Dim Janela As Window = _Janela
            If Janela Is Nothing Then Exit Sub
            _Janela = Nothing
            Janela.Dispatcher.Invoke(Sub() Janela.Close())
        End Sub

    End Class

End Namespace
