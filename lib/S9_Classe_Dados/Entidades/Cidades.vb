Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cidades.
''' </summary>
Public Class Cidades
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

    Private _Cidade As String
    Public Property Cidade As String
        Get
            Return _Cidade
        End Get
        Set(value As String)
            SetProperty(_Cidade, value)
        End Set
    End Property

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Cod_Ibge As String
    Public Property Cod_Ibge As String
        Get
            Return _Cod_Ibge
        End Get
        Set(value As String)
            SetProperty(_Cod_Ibge, value)
        End Set
    End Property

    Private _Padrao As Boolean
    Public Property Padrao As Boolean
        Get
            Return _Padrao
        End Get
        Set(value As Boolean)
            SetProperty(_Padrao, value)
        End Set
    End Property

    ''' <summary>
    ''' Whether the row may be changed: the cities of the official list that come with the system
    ''' (Padrao) are kept as they are.
    ''' </summary>
    Public Function Editavel() As Boolean
        Return Not Padrao
    End Function

End Class
