Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The items of the future-delivery sales of one customer and one product (colour, size, edition) shown as one line
''' of the delivery screen: what was sold, delivered and is still to deliver summed; the quantity delivered now
''' (Nova_Entrega) is shared among its items, the oldest sale first.
''' </summary>
Public Class Produtos_Agrupados_VEF
    Inherits BindableBase

    Public Sub New(Itens As IEnumerable(Of View_Movimento_Prod_Serv_Detalhe_Estoque))
        Me.Itens = Itens.ToList()
        Dim Primeiro = Me.Itens.First()
        Nome_Fornecedor_Cliente = Primeiro.Nome_Fornecedor_Cliente
        Ordem_Prod_Serv = Primeiro.Ordem_Prod_Serv
        Codigo_Prod_Serv = Primeiro.Codigo_Prod_Serv
        Nome_Prod_Serv = Primeiro.Nome_Prod_Serv
        Tipo_Prod_Serv = Primeiro.Tipo_Prod_Serv
        Qtde_Fracionada_Casas_Decimais = Primeiro.Qtde_Fracionada_Casas_Decimais
        Codigo_Cor = Primeiro.Codigo_Cor
        Nome_Cor = Primeiro.Nome_Cor
        Codigo_Tamanho = Primeiro.Codigo_Tamanho
        Nome_Tamanho = Primeiro.Nome_Tamanho
        Codigo_Edicao = Primeiro.Codigo_Edicao
        Nome_Edicao = Primeiro.Nome_Edicao
        Valor_Un = Primeiro.Valor_Un
    End Sub

    ''' <summary>The items of the sales grouped in the line, in the order of the sales.</summary>
    Public ReadOnly Property Itens As List(Of View_Movimento_Prod_Serv_Detalhe_Estoque)

    Public ReadOnly Property Nome_Fornecedor_Cliente As String
    Public ReadOnly Property Ordem_Prod_Serv As Integer?
    Public ReadOnly Property Codigo_Prod_Serv As String
    Public ReadOnly Property Nome_Prod_Serv As String
    Public ReadOnly Property Tipo_Prod_Serv As String
    Public ReadOnly Property Qtde_Fracionada_Casas_Decimais As Decimal
    Public ReadOnly Property Codigo_Cor As String
    Public ReadOnly Property Nome_Cor As String
    Public ReadOnly Property Codigo_Tamanho As String
    Public ReadOnly Property Nome_Tamanho As String
    Public ReadOnly Property Codigo_Edicao As String
    Public ReadOnly Property Nome_Edicao As String
    Public ReadOnly Property Valor_Un As Decimal

    Public ReadOnly Property Qtd_Entregue As Decimal
        Get
            Return Itens.Sum(Function(I) I.Qtd_Entregue)
        End Get
    End Property

    Public ReadOnly Property Qtd_Falta_Entregar As Decimal
        Get
            Return Itens.Sum(Function(I) I.Qtd_Falta_Entregar)
        End Get
    End Property

    Private _Nova_Entrega As Decimal
    ''' <summary>The quantity delivered (or cancelled) now of the line.</summary>
    Public Property Nova_Entrega As Decimal
        Get
            Return _Nova_Entrega
        End Get
        Set(value As Decimal)
            SetProperty(_Nova_Entrega, value)
        End Set
    End Property

    ''' <summary>The lots chosen for the quantity delivered now.</summary>
    Public Property Lista_Utilizados_Lotes As New List(Of View_Movimento_Prod_Serv_Lote)

    ''' <summary>The serial numbers chosen for the quantity delivered now.</summary>
    Public Property Lista_Utilizados_Series As New List(Of View_Movimento_Prod_Serv_Serie)

    ''' <summary>Tells the grid that what was delivered and what is still to deliver changed.</summary>
    Public Sub Atualizar_Quantidades()
        Envia_Propriedade_Alterada("Qtd_Entregue")
        Envia_Propriedade_Alterada("Qtd_Falta_Entregar")
    End Sub

End Class
