Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Situacoes_OS: a service order situation the employee may use when his situations are limited.
''' </summary>
Public Class Funcionarios_Situacoes_OS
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

    Private _Ordem_Situacao_OS As Integer
    ''' <summary>Ordem of the situation (Configuracoes_Ordem_Servico_Situacoes).</summary>
    Public Property Ordem_Situacao_OS As Integer
        Get
            Return _Ordem_Situacao_OS
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Situacao_OS, value)
        End Set
    End Property

End Class
