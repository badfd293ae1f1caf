Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Vales.
''' </summary>
Public Class View_Funcionarios_Vales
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

    Private _Ordem_Financeiro_Contas As Integer
    Public Property Ordem_Financeiro_Contas As Integer
        Get
            Return _Ordem_Financeiro_Contas
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro_Contas, value)
        End Set
    End Property

    Private _Tipo_Formas_Nome As String
    Public Property Tipo_Formas_Nome As String
        Get
            Return _Tipo_Formas_Nome
        End Get
        Set(value As String)
            SetProperty(_Tipo_Formas_Nome, value)
        End Set
    End Property

    ''' <summary>The employee the voucher was given to.</summary>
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
