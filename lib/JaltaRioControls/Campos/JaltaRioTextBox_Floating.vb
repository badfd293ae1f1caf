''' <summary>Campo de filtro que flutua sobre a lista de um relatório (a tela muda o texto e a visibilidade).</summary>
Public Class JaltaRioTextBox_Floating
    Inherits JaltaRioTextBox
End Class
