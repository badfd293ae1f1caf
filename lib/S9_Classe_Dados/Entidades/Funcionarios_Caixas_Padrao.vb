Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Caixas_Padrao.
''' </summary>
Public Class Funcionarios_Caixas_Padrao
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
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

    Private _Permite_Alterar As Boolean
    Public Property Permite_Alterar As Boolean
        Get
            Return _Permite_Alterar
        End Get
        Set(value As Boolean)
            SetProperty(_Permite_Alterar, value)
        End Set
    End Property

End Class
