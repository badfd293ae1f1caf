Imports JaltaRio_Classe_Dados

''' <summary>
''' The sale price by the SEBRAE method (the cost assistant's price assistant): the cost divided by the markup divisor,
''' 1 less the variable expenses (taxes, commissions, card fees), the fixed expenses and the profit wanted, as
''' percentages of the price.
''' </summary>
Public Class Classe_Calculo_Sebrae
    Inherits BindableBase

    Private _Custo As Decimal
    Private _Percentual_Despesas_Variaveis As Decimal
    Private _Percentual_Despesas_Fixas As Decimal
    Private _Percentual_Lucro As Decimal

    Public Property Custo As Decimal
        Get
            Return _Custo
        End Get
        Set(value As Decimal)
            SetProperty(_Custo, value)
            Envia_Propriedade_Alterada("Preco_Venda")
        End Set
    End Property

    Public Property Percentual_Despesas_Variaveis As Decimal
        Get
            Return _Percentual_Despesas_Variaveis
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Despesas_Variaveis, value)
            Envia_Propriedade_Alterada("Preco_Venda")
        End Set
    End Property

    Public Property Percentual_Despesas_Fixas As Decimal
        Get
            Return _Percentual_Despesas_Fixas
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Despesas_Fixas, value)
            Envia_Propriedade_Alterada("Preco_Venda")
        End Set
    End Property

    Public Property Percentual_Lucro As Decimal
        Get
            Return _Percentual_Lucro
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Lucro, value)
            Envia_Propriedade_Alterada("Preco_Venda")
        End Set
    End Property

    ''' <summary>The sale price (0 while the percentages reach 100 %).</summary>
    Public ReadOnly Property Preco_Venda As Decimal
        Get
            Dim Divisor = 1D - (Percentual_Despesas_Variaveis + Percentual_Despesas_Fixas + Percentual_Lucro) / 100D
            If Divisor <= 0D Then Return 0D
            Return Math.Round(Custo / Divisor, 2)
        End Get
    End Property

End Class
