Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table A_Fazer: a to-do item (title, area, priority, deadline, whether done) of the employee who wrote
''' it, seen by him and by the employees of its permissions (View_A_Fazer_Funcionarios).
''' </summary>
Public Class A_Fazer
    Inherits A_Fazer_Pesquisa_Detalhe

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _Importante As Boolean
    Public Property Importante As Boolean
        Get
            Return _Importante
        End Get
        Set(value As Boolean)
            SetProperty(_Importante, value)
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

    Private _Data_Conclusao As Date?
    Public Property Data_Conclusao As Date?
        Get
            Return _Data_Conclusao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Conclusao, value)
        End Set
    End Property

End Class
