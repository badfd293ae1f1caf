Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Administradoras_Cartao_Filial_Conta.
''' </summary>
Public Class Administradoras_Cartao_Filial_Conta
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

    Private _Ordem_Administradora_Cartao As Integer
    Public Property Ordem_Administradora_Cartao As Integer
        Get
            Return _Ordem_Administradora_Cartao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Administradora_Cartao, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Parcela_Minima As Integer
    Public Property Parcela_Minima As Integer
        Get
            Return _Parcela_Minima
        End Get
        Set(value As Integer)
            SetProperty(_Parcela_Minima, value)
        End Set
    End Property

    Private _Parcela_Maxima As Integer
    Public Property Parcela_Maxima As Integer
        Get
            Return _Parcela_Maxima
        End Get
        Set(value As Integer)
            SetProperty(_Parcela_Maxima, value)
        End Set
    End Property

    Private _Taxa_Adm As Decimal
    Public Property Taxa_Adm As Decimal
        Get
            Return _Taxa_Adm
        End Get
        Set(value As Decimal)
            SetProperty(_Taxa_Adm, value)
        End Set
    End Property

    Private _Valor_Fixo As Decimal
    Public Property Valor_Fixo As Decimal
        Get
            Return _Valor_Fixo
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Fixo, value)
        End Set
    End Property

    Private _Ordem_Fornecedor As Integer
    Public Property Ordem_Fornecedor As Integer
        Get
            Return _Ordem_Fornecedor
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Fornecedor, value)
        End Set
    End Property

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
        End Set
    End Property

    Private _Baixa_Automatica As Boolean
    Public Property Baixa_Automatica As Boolean
        Get
            Return _Baixa_Automatica
        End Get
        Set(value As Boolean)
            SetProperty(_Baixa_Automatica, value)
        End Set
    End Property

    Private _Dias_Pagar_Primeira_Parc As Integer
    Public Property Dias_Pagar_Primeira_Parc As Integer
        Get
            Return _Dias_Pagar_Primeira_Parc
        End Get
        Set(value As Integer)
            SetProperty(_Dias_Pagar_Primeira_Parc, value)
        End Set
    End Property

    Private _Dias_Pagar_Demais_Parc As Integer
    Public Property Dias_Pagar_Demais_Parc As Integer
        Get
            Return _Dias_Pagar_Demais_Parc
        End Get
        Set(value As Integer)
            SetProperty(_Dias_Pagar_Demais_Parc, value)
        End Set
    End Property

    Private _Inativa As Boolean
    Public Property Inativa As Boolean
        Get
            Return _Inativa
        End Get
        Set(value As Boolean)
            SetProperty(_Inativa, value)
        End Set
    End Property

    Private _Bloqueado As Boolean
    Public Property Bloqueado As Boolean
        Get
            Return _Bloqueado
        End Get
        Set(value As Boolean)
            SetProperty(_Bloqueado, value)
        End Set
    End Property

End Class
