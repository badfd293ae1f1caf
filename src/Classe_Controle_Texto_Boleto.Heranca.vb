''' <summary>
''' Inherits BindableBase, so its properties can notify bound views of changes.
''' </summary>
Partial Public Class Classe_Controle_Texto_Boleto
    Inherits JaltaRio_Classe_Dados.BindableBase

End Class
