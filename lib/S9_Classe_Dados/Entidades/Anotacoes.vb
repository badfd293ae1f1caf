Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Anotacoes: a note of an employee (Ordem_Funcionario, who wrote it, on Data_Cadastro), seen
''' by him and by the employees of its permissions (View_Anotacoes_Funcionarios).
''' </summary>
Public Class Anotacoes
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

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

    ''' <summary>The text of the note (rich text).</summary>
    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Criptografar As Boolean
    Public Property Criptografar As Boolean
        Get
            Return _Criptografar
        End Get
        Set(value As Boolean)
            SetProperty(_Criptografar, value)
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

    Private _Data_Cadastro As Date
    Public Property Data_Cadastro As Date
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

End Class
