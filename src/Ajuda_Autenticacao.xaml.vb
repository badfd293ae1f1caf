''' <summary>
''' Base type JaltaRioPopup and all content are declared in the XAML.
''' </summary>
Public Class Ajuda_Autenticacao
    ' Nada aqui, por enquanto. Apenas esta tela XAML.
End Class
