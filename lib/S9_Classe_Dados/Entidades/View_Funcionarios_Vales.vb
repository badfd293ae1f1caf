Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Funcionarios_Vales: a voucher (advance) given to an employee, the account it was paid with, and its settlement.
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

    Private _Descricao As String
    ''' <summary>What the voucher was for.</summary>
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Valor As Decimal
    ''' <summary>The value advanced.</summary>
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Data_Lancamento As Date?
    ''' <summary>When it was given.</summary>
    Public Property Data_Lancamento As Date?
        Get
            Return _Data_Lancamento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Lancamento, value)
        End Set
    End Property

    Private _Data_Vencimento As Date?
    ''' <summary>When it is to be discounted.</summary>
    Public Property Data_Vencimento As Date?
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Vencimento, value)
        End Set
    End Property

    Private _Baixado As Boolean
    ''' <summary>Settled (discounted from the employee).</summary>
    Public Property Baixado As Boolean
        Get
            Return _Baixado
        End Get
        Set(value As Boolean)
            SetProperty(_Baixado, value)
        End Set
    End Property

    Private _Data_Baixa As Date?
    ''' <summary>When it was settled.</summary>
    Public Property Data_Baixa As Date?
        Get
            Return _Data_Baixa
        End Get
        Set(value As Date?)
            SetProperty(_Data_Baixa, value)
        End Set
    End Property

    Private _Descricao_Baixa As String
    ''' <summary>How it was settled.</summary>
    Public Property Descricao_Baixa As String
        Get
            Return _Descricao_Baixa
        End Get
        Set(value As String)
            SetProperty(_Descricao_Baixa, value)
        End Set
    End Property

End Class
