Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Compromissos_Agrupamento: a named set of employees whose appointments an employee
''' (Ordem_Funcionario) views together on the calendar; its members are Compromissos_Agrupamento_Funcionarios.
''' </summary>
Public Class Compromissos_Agrupamento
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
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

End Class
