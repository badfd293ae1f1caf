Imports JaltaRio_Classe_Dados

Namespace Outros.Correcao_Erros.Correcao_Consignacoes.Detalhe

    ''' <summary>
    ''' A consignment (sequence, date) of the party in the consignment correction: its products with what was sent, came
    ''' back and was sold and the balance still consigned (Itens), the balance of the whole consignment (Saldo) and whether
    ''' it is marked to be corrected (Marcado).
    ''' </summary>
    Public Class Correcao_ConsignacaoDetalhe
        Inherits BindableBase

        Private _Marcado As Boolean
        Private _Saldo As Decimal

        Public Property Sequencia As Integer
        Public Property Data As Date?
        Public Property Itens As New List(Of Linha_Consignacao_Relatorio)

        Public Property Marcado As Boolean
            Get
                Return _Marcado
            End Get
            Set(value As Boolean)
                SetProperty(_Marcado, value)
            End Set
        End Property

        Public ReadOnly Property Saldo As Decimal
            Get
                Return _Saldo
            End Get
        End Property

        ''' <summary>Each product's balance is what was sent less what came back and was sold; the consignment's is their sum.</summary>
        Public Sub Calcular_Saldo_Consignacoes_Abertas()
            For Each Item In Itens
                Item.Saldo = Item.Enviado - Item.Devolvido - Item.Vendido
            Next
            SetProperty(_Saldo, Itens.Sum(Function(I) I.Saldo), "Saldo")
        End Sub

        Public Overrides Function ToString() As String
            Return Sequencia & If(Data.HasValue, " de " & Data.Value.ToString("dd/MM/yyyy"), "") & " - Saldo: " & Saldo.ToString("N3") & If(Marcado, " (marcada)", "")
        End Function

    End Class

End Namespace
