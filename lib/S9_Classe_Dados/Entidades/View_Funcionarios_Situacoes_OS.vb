Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Situacoes_OS.
''' </summary>
Public Class View_Funcionarios_Situacoes_OS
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

    Private _Ordem_Situacao_OS As Integer
    Public Property Ordem_Situacao_OS As Integer
        Get
            Return _Ordem_Situacao_OS
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Situacao_OS, value)
        End Set
    End Property

End Class
