Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Grupos.
''' </summary>
Public Class Funcionarios_Grupos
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

    Private _Ordem_Grupo As Integer
    ''' <summary>The group (Grupos_Funcionarios) the employee belongs to.</summary>
    Public Property Ordem_Grupo As Integer
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

End Class
