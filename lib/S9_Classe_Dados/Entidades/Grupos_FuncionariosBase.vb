Imports JaltaRio_Classe_Dados

''' <summary>
''' The key of a group of employees, which the group rows (Grupos_Funcionarios_Detalhe, Grupos_Funcionarios) inherit.
''' </summary>
Public Class Grupos_FuncionariosBase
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

End Class
