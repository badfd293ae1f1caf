Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Caixas_Sangria: a withdrawal (sangria) from a cash register: the money, card slips, cheques and
''' vouchers taken out, the register they went to, who took them and who authorised it.
''' </summary>
Public Class Caixas_Sangria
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

    Private _Ordem_Caixa As Integer
    Public Property Ordem_Caixa As Integer
        Get
            Return _Ordem_Caixa
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa, value)
        End Set
    End Property

    Private _Ordem_Caixa_Destino As Integer
    Public Property Ordem_Caixa_Destino As Integer
        Get
            Return _Ordem_Caixa_Destino
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Caixa_Destino, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Liberou As Integer
    Public Property Ordem_Funcionario_Liberou As Integer
        Get
            Return _Ordem_Funcionario_Liberou
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Liberou, value)
        End Set
    End Property

    Private _Data As Date?
    Public Property Data As Date?
        Get
            Return _Data
        End Get
        Set(value As Date?)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Valor_Dinheiro As Decimal
    Public Property Valor_Dinheiro As Decimal
        Get
            Return _Valor_Dinheiro
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Dinheiro, value)
        End Set
    End Property

    Private _Valor_Cartoes As Decimal
    Public Property Valor_Cartoes As Decimal
        Get
            Return _Valor_Cartoes
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Cartoes, value)
        End Set
    End Property

    Private _Valor_Cheques As Decimal
    Public Property Valor_Cheques As Decimal
        Get
            Return _Valor_Cheques
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Cheques, value)
        End Set
    End Property

    Private _Valor_Vales As Decimal
    Public Property Valor_Vales As Decimal
        Get
            Return _Valor_Vales
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Vales, value)
        End Set
    End Property

End Class
