''' <summary>
''' Opened by UC_Configuracoes_Email_Firewall; base type and content live in the XAML.
''' </summary>
Public Class Ajuda_Firewall
    ' Nada aqui, por enquanto. Apenas esta tela XAML.
End Class
