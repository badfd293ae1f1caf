Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Prod_Serv_Assis_Custo: the cost assistant of a product (Ordem_Prod_Serv). The purchase side
''' (list price, supplier discount, IPI, freight, ICMS credit, ICMS ST, financial and other costs, as percentages of the
''' list price or values) gives the cost (Compra_Preco_Total); the sale side (ICMS, Simples, IPI, freight, other
''' expenses and the profit, as percentages of the sale price) gives the sale price (Venda_Preco_Calculado).
''' </summary>
Public Class Prod_Serv_Assis_Custo
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Compra_Preco_Lista As Decimal
    Public Property Compra_Preco_Lista As Decimal
        Get
            Return _Compra_Preco_Lista
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Preco_Lista, value)
        End Set
    End Property

    Private _Compra_Desconto_Percentual As Decimal
    Public Property Compra_Desconto_Percentual As Decimal
        Get
            Return _Compra_Desconto_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Desconto_Percentual, value)
        End Set
    End Property

    Private _Compra_IPI_Percentual As Decimal
    Public Property Compra_IPI_Percentual As Decimal
        Get
            Return _Compra_IPI_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_IPI_Percentual, value)
        End Set
    End Property

    Private _Compra_Frete_Percentual As Decimal
    Public Property Compra_Frete_Percentual As Decimal
        Get
            Return _Compra_Frete_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Frete_Percentual, value)
        End Set
    End Property

    Private _Compra_ICMS_Normal_Percentual As Decimal
    Public Property Compra_ICMS_Normal_Percentual As Decimal
        Get
            Return _Compra_ICMS_Normal_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_ICMS_Normal_Percentual, value)
        End Set
    End Property

    Private _Compra_ICMS_Subst_Valor As Decimal
    Public Property Compra_ICMS_Subst_Valor As Decimal
        Get
            Return _Compra_ICMS_Subst_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_ICMS_Subst_Valor, value)
        End Set
    End Property

    Private _Compra_Margem_MVA_ST As Decimal
    Public Property Compra_Margem_MVA_ST As Decimal
        Get
            Return _Compra_Margem_MVA_ST
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Margem_MVA_ST, value)
        End Set
    End Property

    Private _Compra_Aliquota_ICMS_ST As Decimal
    Public Property Compra_Aliquota_ICMS_ST As Decimal
        Get
            Return _Compra_Aliquota_ICMS_ST
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Aliquota_ICMS_ST, value)
        End Set
    End Property

    Private _Compra_Reducao_Aliquota_ST As Decimal
    Public Property Compra_Reducao_Aliquota_ST As Decimal
        Get
            Return _Compra_Reducao_Aliquota_ST
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Reducao_Aliquota_ST, value)
        End Set
    End Property

    Private _Compra_Custo_Financeiro_Percentual As Decimal
    Public Property Compra_Custo_Financeiro_Percentual As Decimal
        Get
            Return _Compra_Custo_Financeiro_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Custo_Financeiro_Percentual, value)
        End Set
    End Property

    Private _Compra_Outros_Percentual As Decimal
    Public Property Compra_Outros_Percentual As Decimal
        Get
            Return _Compra_Outros_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Outros_Percentual, value)
        End Set
    End Property

    Private _Compra_Preco_Total As Decimal
    Public Property Compra_Preco_Total As Decimal
        Get
            Return _Compra_Preco_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Compra_Preco_Total, value)
        End Set
    End Property

    Private _Tipo_Calculo As String
    Public Property Tipo_Calculo As String
        Get
            Return _Tipo_Calculo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Calculo, value)
        End Set
    End Property

    Private _Lucro_Percentual As Decimal
    Public Property Lucro_Percentual As Decimal
        Get
            Return _Lucro_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Lucro_Percentual, value)
        End Set
    End Property

    Private _Lucro_Sobre_Custo As Boolean
    Public Property Lucro_Sobre_Custo As Boolean
        Get
            Return _Lucro_Sobre_Custo
        End Get
        Set(value As Boolean)
            SetProperty(_Lucro_Sobre_Custo, value)
        End Set
    End Property

    Private _Venda_ICMS_Percentual As Decimal
    Public Property Venda_ICMS_Percentual As Decimal
        Get
            Return _Venda_ICMS_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_ICMS_Percentual, value)
        End Set
    End Property

    Private _Venda_ICMS_Valor As Decimal
    Public Property Venda_ICMS_Valor As Decimal
        Get
            Return _Venda_ICMS_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_ICMS_Valor, value)
        End Set
    End Property

    Private _Venda_Simples_Percentual As Decimal
    Public Property Venda_Simples_Percentual As Decimal
        Get
            Return _Venda_Simples_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Simples_Percentual, value)
        End Set
    End Property

    Private _Venda_Simples_Valor As Decimal
    Public Property Venda_Simples_Valor As Decimal
        Get
            Return _Venda_Simples_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Simples_Valor, value)
        End Set
    End Property

    Private _Venda_IPI_Percentual As Decimal
    Public Property Venda_IPI_Percentual As Decimal
        Get
            Return _Venda_IPI_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_IPI_Percentual, value)
        End Set
    End Property

    Private _Venda_IPI_Valor As Decimal
    Public Property Venda_IPI_Valor As Decimal
        Get
            Return _Venda_IPI_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_IPI_Valor, value)
        End Set
    End Property

    Private _Venda_Frete_Percentual As Decimal
    Public Property Venda_Frete_Percentual As Decimal
        Get
            Return _Venda_Frete_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Frete_Percentual, value)
        End Set
    End Property

    Private _Venda_Frete_Valor As Decimal
    Public Property Venda_Frete_Valor As Decimal
        Get
            Return _Venda_Frete_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Frete_Valor, value)
        End Set
    End Property

    Private _Venda_Outras_Despesas_Percentual As Decimal
    Public Property Venda_Outras_Despesas_Percentual As Decimal
        Get
            Return _Venda_Outras_Despesas_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Outras_Despesas_Percentual, value)
        End Set
    End Property

    Private _Venda_Outras_Despesas_Valor As Decimal
    Public Property Venda_Outras_Despesas_Valor As Decimal
        Get
            Return _Venda_Outras_Despesas_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Outras_Despesas_Valor, value)
        End Set
    End Property

    Private _Venda_Lucro_Valor As Decimal
    Public Property Venda_Lucro_Valor As Decimal
        Get
            Return _Venda_Lucro_Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Lucro_Valor, value)
        End Set
    End Property

    Private _Venda_Preco_Calculado As Decimal
    Public Property Venda_Preco_Calculado As Decimal
        Get
            Return _Venda_Preco_Calculado
        End Get
        Set(value As Decimal)
            SetProperty(_Venda_Preco_Calculado, value)
        End Set
    End Property

End Class
