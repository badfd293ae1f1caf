''' <summary>
''' What the employee may see in a product's stock detail (screen UC_ProdServ_Detalhe_Estoque): the current stock, orders,
''' pending purchase and sale orders, reservations, future deliveries, expedition, loans received and lent, and the
''' supplier of a purchase order.
''' </summary>
Public Class Classe_ProdServ_Detalhe_Estoque_Permissoes
    Inherits Permissoes

    Public Sub New(Ordem_Funcionario As Integer)
        MyBase.New("UC_ProdServ_Detalhe_Estoque", Ordem_Funcionario)
    End Sub

    Public ReadOnly Property MOSTRAR_ESTOQUE_ATUAL As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_ESTOQUE_ATUAL")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_ENCOMENDAS As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_ENCOMENDAS")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_PEDIDOS_COMPRA_PENDENTES As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_PEDIDOS_COMPRA_PENDENTES")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_PEDIDOS_VENDA_PENDENTES As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_PEDIDOS_VENDA_PENDENTES")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_RESERVADO As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_RESERVADO")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_ENTREGA_FUTURA As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_ENTREGA_FUTURA")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_EXPEDICAO As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_EXPEDICAO")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_EMPRESTIMOS_ENTRADA As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_EMPRESTIMOS_ENTRADA")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_EMPRESTIMOS_SAIDA As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_EMPRESTIMOS_SAIDA")
        End Get
    End Property

    Public ReadOnly Property MOSTRAR_FORNECEDOR_COMPRA As Boolean
        Get
            Return Valor_Boolean("MOSTRAR_FORNECEDOR_COMPRA")
        End Get
    End Property

End Class
