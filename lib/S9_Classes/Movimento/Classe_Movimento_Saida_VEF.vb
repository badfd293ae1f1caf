Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The exit movement that records a delivery of items of future-delivery sales (operation of the kind EVF chosen in
''' the delivery screen's settings), made out to the sales' customer.
''' </summary>
Public Class Classe_Movimento_Saida_VEF
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item(Of Movimento_Item_Saida))

    Public Sub New()
        MyBase.New(Telas_Movimento.Saida, New Classe_Movimento_Item(Of Movimento_Item_Saida))
    End Sub

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

End Class
