''' <summary>
''' The base type must stay JaltaRioTela_Acoplavel to match the XAML root element; all layout and
''' bindings live in the markup.
''' </summary>
Public Class Tela_Busca_Simples
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
End Class
