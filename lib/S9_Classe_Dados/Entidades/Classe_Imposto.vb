Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Classe_Imposto.
''' </summary>
Public Class Classe_Imposto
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

    Private _Codigo As String
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Inativo As Boolean
    Public Property Inativo As Boolean
        Get
            Return _Inativo
        End Get
        Set(value As Boolean)
            SetProperty(_Inativo, value)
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

    ''' <summary>"S" for the classes of exits (sales), "E" for those of entries (purchases).</summary>
    Private _Tipo_Operacao As String
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

End Class
