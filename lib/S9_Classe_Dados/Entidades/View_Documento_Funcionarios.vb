Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Documento_Funcionarios.
''' </summary>
Public Class View_Documento_Funcionarios
    Inherits BindableBase
    Implements ITipoDetalhe_Funcionario

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Dono As Boolean
    Public Property Dono As Boolean Implements ITipoDetalhe_Funcionario.Dono
        Get
            Return _Dono
        End Get
        Set(value As Boolean)
            SetProperty(_Dono, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer Implements ITipoDetalhe_Funcionario.Ordem_Funcionario
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

End Class
