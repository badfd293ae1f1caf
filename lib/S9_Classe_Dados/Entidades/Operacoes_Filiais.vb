Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Operacoes_Filiais: a branch allowed to use an operation (an operation with
''' none is allowed in every branch).
''' </summary>
Public Class Operacoes_Filiais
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

    Private _Ordem_Operacao As Integer
    Public Property Ordem_Operacao As Integer
        Get
            Return _Ordem_Operacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao, value)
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

End Class
