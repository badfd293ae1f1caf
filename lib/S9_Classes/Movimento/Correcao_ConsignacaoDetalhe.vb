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
        Private _Lidos As Dictionary(Of Linha_Consignacao_Relatorio, (Devolvido As Decimal, Vendido As Decimal))

        Public Property Sequencia As Integer
        ''' <summary>The key of the consignment's movement (the withdrawal of the products).</summary>
        Public Property Ordem_Movimento As Integer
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

        ''' <summary>
        ''' Each product's balance is what was sent less what came back and was sold; the consignment's is their sum. The
        ''' first calculation is the one of the consignment as read: its returns and sales are kept (Itens_Conclusao).
        ''' </summary>
        Public Sub Calcular_Saldo_Consignacoes_Abertas()
            If _Lidos Is Nothing Then _Lidos = Itens.ToDictionary(Function(I) I, Function(I) (I.Devolvido, I.Vendido))
            For Each Item In Itens
                Item.Saldo = Item.Enviado - Item.Devolvido - Item.Vendido
            Next
            SetProperty(_Saldo, Itens.Sum(Function(I) I.Saldo), "Saldo")
        End Sub

        ''' <summary>
        ''' What concluding the consignment moves, for each product that held a balance when read: what was informed as
        ''' sold since then is sold (Quantidade_Efetivada), the rest of that balance comes back (Quantidade_Devolvida).
        ''' </summary>
        Public Function Itens_Conclusao() As List(Of Consignacao_AcertoDetalhe)
            If _Lidos Is Nothing Then Calcular_Saldo_Consignacoes_Abertas()
            Return Itens.Select(
                Function(I)
                    Dim Lido = _Lidos(I)
                    Dim Saldo_Lido = I.Enviado - Lido.Devolvido - Lido.Vendido
                    Dim Vendido = Math.Min(Saldo_Lido, Math.Max(0D, I.Vendido - Lido.Vendido))
                    Return New Consignacao_AcertoDetalhe With {
                        .Ordem_Prod_Serv = I.Ordem_Prod_Serv, .Prod_Serv_Codigo = I.Codigo, .Prod_Serv_Nome = I.Produto, .Ordem_Cor = I.Ordem_Cor,
                        .Ordem_Tamanho = I.Ordem_Tamanho, .Ordem_Edicao = I.Ordem_Edicao, .Preco_Unitario = I.Preco_Unitario, .Quantidade_Saldo = Saldo_Lido,
                        .Quantidade_Efetivada = Vendido, .Quantidade_Devolvida = Saldo_Lido - Vendido}
                End Function).Where(Function(A) A.Quantidade_Saldo > 0).ToList()
        End Function

        Public Overrides Function ToString() As String
            Return Sequencia & If(Data.HasValue, " de " & Data.Value.ToString("dd/MM/yyyy"), "") & " - Saldo: " & Saldo.ToString("N3") & If(Marcado, " (marcada)", "")
        End Function

    End Class

End Namespace
