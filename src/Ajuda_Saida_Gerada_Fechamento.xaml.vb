Imports S9_Ambiente.Ambiente
''' <summary>
''' Interação lógica para Ajuda_Saida_Gerada_Fechamento.xaml
''' </summary>
Partial Public Class Ajuda_Saida_Gerada_Fechamento
    Inherits JaltaRioControls.JaltaRioPopup

End Class
