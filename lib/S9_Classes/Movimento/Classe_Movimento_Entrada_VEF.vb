Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The entry movement that records the cancellation of items of future-delivery sales not yet delivered (operation of
''' the kind CVE chosen in the delivery screen's settings), made out to the sales' customer.
''' </summary>
Public Class Classe_Movimento_Entrada_VEF
    Inherits Classe_Movimento(Of Movimento_Item_Entrada, Classe_Movimento_Item(Of Movimento_Item_Entrada))

    Public Sub New()
        MyBase.New(Telas_Movimento.Entrada, New Classe_Movimento_Item(Of Movimento_Item_Entrada))
    End Sub

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Entrada
        End Get
    End Property

End Class
