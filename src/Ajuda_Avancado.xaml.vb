''' <summary>
''' Opened by UC_Configuracoes_Email_Avancado; base type and content live in the XAML.
''' </summary>
Public Class Ajuda_Avancado
    ' Nada aqui, por enquanto. Apenas esta tela XAML.
End Class
