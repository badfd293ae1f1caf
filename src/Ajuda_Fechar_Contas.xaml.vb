Imports JaltaRioControls

''' <summary>
''' Interação lógica para Ajuda_Fechar_Contas.xaml
''' </summary>
Partial Public Class Ajuda_Fechar_Contas
    Inherits JaltaRioPopup

End Class
