''' <summary>
''' Base type JaltaRioPopup and all content are declared in the XAML.
''' </summary>
Public Class Ajuda_Geral
    ' Nada aqui, por enquanto. Apenas esta tela XAML.
End Class
