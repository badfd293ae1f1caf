Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Meta_Venda.
''' </summary>
Public Class Meta_Venda
    Inherits Meta_Venda_Detalhe

End Class
