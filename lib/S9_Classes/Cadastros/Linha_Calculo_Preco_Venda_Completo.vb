Imports JaltaRio_Classe_Dados

''' <summary>
''' One product of the complete selling-price calculation: its costs before (Anterior: the supplier's list price and
''' the branch's cost) and after (Atual: those of the entry invoice chosen, else the same), the costs with the purchase
''' taxes of its cost assistant (Calculado), the price of the destination table (Preco_Venda_Anterior) and the new one
''' (Preco_Venda_Atual), with the profit of each over the calculated cost and the markup of the new price. A new price
''' typed in the list recalculates its profit and markup. Alterar: the price (and, when asked, the cost) is adjusted.
''' </summary>
Public Class Linha_Calculo_Preco_Venda_Completo
    Inherits BindableBase

    Public Const Ajuste_Integral As String = "Integral"
    Public Const Ajuste_Parcial As String = "Parcial"

    Public Property Ordem_Prod_Serv As Integer
    Public Property Codigo As String
    Public Property Nome_Modelo As String
    Public Property Fornecedor_Principal As String
    Public Property Marca As String
    Public Property Grupo As String
    Public Property Subgrupo As String
    Public Property Nome_Tabela_Impostos_Calculo As String

    Public Property Data_Preco_Custo_Anterior As Date?
    Public Property Preco_Custo_Avulso_Anterior As Decimal
    Public Property Preco_Custo_Lista_Anterior As Decimal
    Public Property Preco_Custo_Anterior As Decimal
    Public Property Preco_Custo_Avulso_Atual As Decimal
    Public Property Preco_Custo_Lista_Atual As Decimal
    Public Property Preco_Custo_Atual As Decimal
    Public Property Preco_Custo_Anterior_Calculado As Decimal
    Public Property Preco_Custo_Atual_Calculado As Decimal

    Public Property Preco_Venda_Anterior As Decimal
    Public Property Lucro_Anterior As Decimal
    Public Property Lucro_Anterior_Percentual As Decimal

    ''' <summary>The stock before the invoice and the quantity it brought (a partial adjustment weighs the prices by them).</summary>
    Public Property Estoque_Anterior As Decimal
    Public Property Quantidade_Nota As Decimal

    Public Property Tipo_Ajuste As String = Ajuste_Integral

    Private _Preco_Venda_Atual As Decimal
    Public Property Preco_Venda_Atual As Decimal
        Get
            Return _Preco_Venda_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Preco_Venda_Atual, value)
            Calcular_Lucro_Atual()
        End Set
    End Property

    Private _Lucro_Atual As Decimal
    Public Property Lucro_Atual As Decimal
        Get
            Return _Lucro_Atual
        End Get
        Set(value As Decimal)
            SetProperty(_Lucro_Atual, value)
        End Set
    End Property

    Private _Lucro_Atual_Percentual As Decimal
    Public Property Lucro_Atual_Percentual As Decimal
        Get
            Return _Lucro_Atual_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Lucro_Atual_Percentual, value)
        End Set
    End Property

    Private _Margem_Percentual As Decimal
    Public Property Margem_Percentual As Decimal
        Get
            Return _Margem_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Percentual, value)
        End Set
    End Property

    Private _Alterado_Texto As String = ""
    ''' <summary>"*" when the new price differs from the table's.</summary>
    Public Property Alterado_Texto As String
        Get
            Return _Alterado_Texto
        End Get
        Set(value As String)
            SetProperty(_Alterado_Texto, value)
        End Set
    End Property

    Private _Alterar As Boolean
    Public Property Alterar As Boolean
        Get
            Return _Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Alterar, value)
        End Set
    End Property

    ''' <summary>The profit of the table's price over the initial calculated cost, in money and in percent of the price.</summary>
    Public Sub Calcular_Lucro_Anterior()
        Lucro_Anterior = Preco_Venda_Anterior - Preco_Custo_Anterior_Calculado
        Lucro_Anterior_Percentual = Percentual_Sobre(Lucro_Anterior, Preco_Venda_Anterior)
    End Sub

    Private Sub Calcular_Lucro_Atual()
        Lucro_Atual = Preco_Venda_Atual - Preco_Custo_Atual_Calculado
        Lucro_Atual_Percentual = Percentual_Sobre(Lucro_Atual, Preco_Venda_Atual)
        Margem_Percentual = Classe_Tela_Calculo_Custo_Venda_Entrada.Variacao_Percentual(Preco_Venda_Atual, Preco_Custo_Atual_Calculado)
        Alterado_Texto = If(Preco_Venda_Atual <> Preco_Venda_Anterior, "*", "")
        Alterar = Preco_Venda_Atual <> Preco_Venda_Anterior
    End Sub

    Private Shared Function Percentual_Sobre(Valor As Decimal, Base As Decimal) As Decimal
        Return If(Base = 0D, 0D, Math.Round(Valor / Base * 100D, 2))
    End Function

End Class
