Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Liberacao: the Corporate Plus release code of the installation (five parts) and its expiry.
''' </summary>
Public Class Liberacao
    Inherits BindableBase

    Private _Ordem As Integer
    ''' <summary>Key of the row; the release is the row with Ordem 1.</summary>
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Liberacao1 As String
    ''' <summary>Part 1 of the release code as informed.</summary>
    Public Property Liberacao1 As String
        Get
            Return _Liberacao1
        End Get
        Set(value As String)
            SetProperty(_Liberacao1, value)
        End Set
    End Property

    Private _Liberacao2 As String
    ''' <summary>Part 2 of the release code as informed.</summary>
    Public Property Liberacao2 As String
        Get
            Return _Liberacao2
        End Get
        Set(value As String)
            SetProperty(_Liberacao2, value)
        End Set
    End Property

    Private _Liberacao3 As String
    ''' <summary>Part 3 of the release code as informed.</summary>
    Public Property Liberacao3 As String
        Get
            Return _Liberacao3
        End Get
        Set(value As String)
            SetProperty(_Liberacao3, value)
        End Set
    End Property

    Private _Liberacao4 As String
    ''' <summary>Part 4 of the release code as informed.</summary>
    Public Property Liberacao4 As String
        Get
            Return _Liberacao4
        End Get
        Set(value As String)
            SetProperty(_Liberacao4, value)
        End Set
    End Property

    Private _Liberacao5 As String
    ''' <summary>Part 5 of the release code as informed.</summary>
    Public Property Liberacao5 As String
        Get
            Return _Liberacao5
        End Get
        Set(value As String)
            SetProperty(_Liberacao5, value)
        End Set
    End Property

    Private _Liberacao_Completa As String
    ''' <summary>The release code, its parts together.</summary>
    Public Property Liberacao_Completa As String
        Get
            Return _Liberacao_Completa
        End Get
        Set(value As String)
            SetProperty(_Liberacao_Completa, value)
        End Set
    End Property

    Private _Data_Validade As Date?
    ''' <summary>Last day the release holds (none: no expiry).</summary>
    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
        End Set
    End Property

End Class
