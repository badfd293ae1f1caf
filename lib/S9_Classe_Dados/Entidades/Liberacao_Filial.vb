Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Liberacao_Filial: the release of one branch (its code, as the four parts of the release screen
''' together, and how long it holds).
''' </summary>
Public Class Liberacao_Filial
    Inherits BindableBase

    Private _Ordem As Integer
    ''' <summary>Key of the row.</summary>
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Codigo_Filial As String
    ''' <summary>Code of the branch released.</summary>
    Public Property Codigo_Filial As String
        Get
            Return _Codigo_Filial
        End Get
        Set(value As String)
            SetProperty(_Codigo_Filial, value)
        End Set
    End Property

    Private _Liberacao As String
    ''' <summary>The release code.</summary>
    Public Property Liberacao As String
        Get
            Return _Liberacao
        End Get
        Set(value As String)
            SetProperty(_Liberacao, value)
        End Set
    End Property

    Private _Data_Validade As Date?
    ''' <summary>Last day the release holds.</summary>
    Public Property Data_Validade As Date?
        Get
            Return _Data_Validade
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade, value)
        End Set
    End Property

End Class
