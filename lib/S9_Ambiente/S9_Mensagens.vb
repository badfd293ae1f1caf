''' <summary>Plain messages for code that has no screen to host a dialog.</summary>
Public Module S9_Mensagens

    ''' <summary>Shows a warning; the width and height are the size the message asks for, which a plain message box sets itself.</summary>
    Public Sub Mensagem_Aviso(Mensagem As String, Largura As Double, Altura As Double)
        System.Windows.MessageBox.Show(Mensagem, "Aviso", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
    End Sub

End Module
