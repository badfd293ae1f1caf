Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Grupos_Funcionarios.
''' </summary>
Public Class Grupos_Funcionarios
    Inherits Grupos_Funcionarios_Detalhe

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Lista_Funcionarios As String
    Public Property Lista_Funcionarios As String
        Get
            Return _Lista_Funcionarios
        End Get
        Set(value As String)
            SetProperty(_Lista_Funcionarios, value)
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

End Class
