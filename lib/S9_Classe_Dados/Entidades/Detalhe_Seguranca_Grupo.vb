Imports JaltaRio_Classe_Dados

''' <summary>
''' A group of employees whose members may see an office record (Ordem_Pai). Nome_Grupo and Lista (the group's
''' employees) are the group's at the time of adding, for the list. Each kind of record keeps these rows in its own
''' table (View_Anotacoes_Grupos ...), derived from this.
''' </summary>
Public Class Detalhe_Seguranca_Grupo
    Inherits BindableBase
    Implements ITipoDetalhe_Grupo

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Ordem_Pai As Integer
    Public Property Ordem_Pai As Integer Implements ITipoDetalhe_Grupo.Ordem_Pai
        Get
            Return _Ordem_Pai
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Pai, value)
        End Set
    End Property

    Private _Ordem_Grupo As Integer
    Public Property Ordem_Grupo As Integer Implements ITipoDetalhe_Grupo.Ordem_Grupo
        Get
            Return _Ordem_Grupo
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo, value)
        End Set
    End Property

    Private _Nome_Grupo As String
    Public Property Nome_Grupo As String Implements ITipoDetalhe_Grupo.Nome_Grupo
        Get
            Return _Nome_Grupo
        End Get
        Set(value As String)
            SetProperty(_Nome_Grupo, value)
        End Set
    End Property

    Private _Lista As String
    Public Property Lista As String Implements ITipoDetalhe_Grupo.Lista
        Get
            Return _Lista
        End Get
        Set(value As String)
            SetProperty(_Lista, value)
        End Set
    End Property

    Private _Data_Alteracao As Date
    Public Property Data_Alteracao As Date Implements ITipoDetalhe_Grupo.Data_Alteracao
        Get
            Return _Data_Alteracao
        End Get
        Set(value As Date)
            SetProperty(_Data_Alteracao, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Alteracao As Integer
    Public Property Ordem_Funcionario_Alteracao As Integer Implements ITipoDetalhe_Grupo.Ordem_Funcionario_Alteracao
        Get
            Return _Ordem_Funcionario_Alteracao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Alteracao, value)
        End Set
    End Property

    Private _Validacao As String
    Public Property Validacao As String Implements ITipoDetalhe_Grupo.Validacao
        Get
            Return _Validacao
        End Get
        Set(value As String)
            SetProperty(_Validacao, value)
        End Set
    End Property

End Class
