''' <summary>
''' The store-credit (crediário) side of a movement: its instalments are the instalments of the movement's receipt
''' (Controlador_Formas_Recebimento_Pagamento.Controlador_Parcelamento).
''' </summary>
Public Class Classe_Movimento_Crediario

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>The instalments of the movement's receipt.</summary>
    Public ReadOnly Property Controlador_Parcelas As Classe_Formas_Recebimento_Pagamento_Parcela_v2
        Get
            Return _Controlador_Movimento.Controlador_Formas_Recebimento_Pagamento.Controlador_Parcelamento
        End Get
    End Property

End Class
