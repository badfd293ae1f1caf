Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Fontes_Impressao: the fonts a printer of a computer of a branch prints with, one
''' for every style or one (with its size) per style: normal, bold, condensed, two titles and two extras.
''' </summary>
Public Class Configuracoes_Fontes_Impressao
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

    Private _Computador As String
    Public Property Computador As String
        Get
            Return _Computador
        End Get
        Set(value As String)
            SetProperty(_Computador, value)
        End Set
    End Property

    Private _Impressora As String
    Public Property Impressora As String
        Get
            Return _Impressora
        End Get
        Set(value As String)
            SetProperty(_Impressora, value)
        End Set
    End Property

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Tipo As String
    ''' <summary>The kind of printing the fonts are for.</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Fonte_Unica As Boolean
    ''' <summary>One font and size for every style (Fonte, Fonte_Tamanho), else one per style.</summary>
    Public Property Fonte_Unica As Boolean
        Get
            Return _Fonte_Unica
        End Get
        Set(value As Boolean)
            SetProperty(_Fonte_Unica, value)
        End Set
    End Property

    Private _Fonte As String
    Public Property Fonte As String
        Get
            Return _Fonte
        End Get
        Set(value As String)
            SetProperty(_Fonte, value)
        End Set
    End Property

    Private _Fonte_Tamanho As Decimal
    Public Property Fonte_Tamanho As Decimal
        Get
            Return _Fonte_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Fonte_Tamanho, value)
        End Set
    End Property

    Private _Normal As String
    Public Property Normal As String
        Get
            Return _Normal
        End Get
        Set(value As String)
            SetProperty(_Normal, value)
        End Set
    End Property

    Private _Normal_Tamanho As Decimal
    Public Property Normal_Tamanho As Decimal
        Get
            Return _Normal_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Normal_Tamanho, value)
        End Set
    End Property

    Private _Negrito As String
    Public Property Negrito As String
        Get
            Return _Negrito
        End Get
        Set(value As String)
            SetProperty(_Negrito, value)
        End Set
    End Property

    Private _Negrito_Tamanho As Decimal
    Public Property Negrito_Tamanho As Decimal
        Get
            Return _Negrito_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Negrito_Tamanho, value)
        End Set
    End Property

    Private _Condensada As String
    Public Property Condensada As String
        Get
            Return _Condensada
        End Get
        Set(value As String)
            SetProperty(_Condensada, value)
        End Set
    End Property

    Private _Condensada_Tamanho As Decimal
    Public Property Condensada_Tamanho As Decimal
        Get
            Return _Condensada_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Condensada_Tamanho, value)
        End Set
    End Property

    Private _Titulo1 As String
    Public Property Titulo1 As String
        Get
            Return _Titulo1
        End Get
        Set(value As String)
            SetProperty(_Titulo1, value)
        End Set
    End Property

    Private _Titulo1_Tamanho As Decimal
    Public Property Titulo1_Tamanho As Decimal
        Get
            Return _Titulo1_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Titulo1_Tamanho, value)
        End Set
    End Property

    Private _Titulo2 As String
    Public Property Titulo2 As String
        Get
            Return _Titulo2
        End Get
        Set(value As String)
            SetProperty(_Titulo2, value)
        End Set
    End Property

    Private _Titulo2_Tamanho As Decimal
    Public Property Titulo2_Tamanho As Decimal
        Get
            Return _Titulo2_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Titulo2_Tamanho, value)
        End Set
    End Property

    Private _Extra1 As String
    Public Property Extra1 As String
        Get
            Return _Extra1
        End Get
        Set(value As String)
            SetProperty(_Extra1, value)
        End Set
    End Property

    Private _Extra1_Tamanho As Decimal
    Public Property Extra1_Tamanho As Decimal
        Get
            Return _Extra1_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Extra1_Tamanho, value)
        End Set
    End Property

    Private _Extra2 As String
    Public Property Extra2 As String
        Get
            Return _Extra2
        End Get
        Set(value As String)
            SetProperty(_Extra2, value)
        End Set
    End Property

    Private _Extra2_Tamanho As Decimal
    Public Property Extra2_Tamanho As Decimal
        Get
            Return _Extra2_Tamanho
        End Get
        Set(value As Decimal)
            SetProperty(_Extra2_Tamanho, value)
        End Set
    End Property

End Class
