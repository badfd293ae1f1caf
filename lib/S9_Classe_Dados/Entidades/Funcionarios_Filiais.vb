Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Filiais: a branch the employee may log into (Permitido) or may not
''' (not Permitido), apart from what Funcionarios.Filial_Todas gives.
''' </summary>
Public Class Funcionarios_Filiais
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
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

    Private _Permitido As Boolean
    Public Property Permitido As Boolean
        Get
            Return _Permitido
        End Get
        Set(value As Boolean)
            SetProperty(_Permitido, value)
        End Set
    End Property

End Class
