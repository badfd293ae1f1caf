Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Layout_Impressao.
''' </summary>
Public Class Layout_Impressao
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

    Private _Altura_Grid As Decimal
    Public Property Altura_Grid As Decimal
        Get
            Return _Altura_Grid
        End Get
        Set(value As Decimal)
            SetProperty(_Altura_Grid, value)
        End Set
    End Property

    Private _Ativo As Boolean
    Public Property Ativo As Boolean
        Get
            Return _Ativo
        End Get
        Set(value As Boolean)
            SetProperty(_Ativo, value)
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

    Private _Formato_Folha As String
    Public Property Formato_Folha As String
        Get
            Return _Formato_Folha
        End Get
        Set(value As String)
            SetProperty(_Formato_Folha, value)
        End Set
    End Property

    Private _Formato_Layout As String
    Public Property Formato_Layout As String
        Get
            Return _Formato_Layout
        End Get
        Set(value As String)
            SetProperty(_Formato_Layout, value)
        End Set
    End Property

    Private _Largura_Grid As Decimal
    Public Property Largura_Grid As Decimal
        Get
            Return _Largura_Grid
        End Get
        Set(value As Decimal)
            SetProperty(_Largura_Grid, value)
        End Set
    End Property

    Private _Margem_Direita As Decimal
    Public Property Margem_Direita As Decimal
        Get
            Return _Margem_Direita
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Direita, value)
        End Set
    End Property

    Private _Margem_Esquerda As Decimal
    Public Property Margem_Esquerda As Decimal
        Get
            Return _Margem_Esquerda
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Esquerda, value)
        End Set
    End Property

    Private _Margem_Inferior As Decimal
    Public Property Margem_Inferior As Decimal
        Get
            Return _Margem_Inferior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Inferior, value)
        End Set
    End Property

    Private _Margem_Superior As Decimal
    Public Property Margem_Superior As Decimal
        Get
            Return _Margem_Superior
        End Get
        Set(value As Decimal)
            SetProperty(_Margem_Superior, value)
        End Set
    End Property

    Private _Modelo As String
    Public Property Modelo As String
        Get
            Return _Modelo
        End Get
        Set(value As String)
            SetProperty(_Modelo, value)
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

    Private _Padrao As Boolean
    Public Property Padrao As Boolean
        Get
            Return _Padrao
        End Get
        Set(value As Boolean)
            SetProperty(_Padrao, value)
        End Set
    End Property

    Private _Tipo_Layout As String
    Public Property Tipo_Layout As String
        Get
            Return _Tipo_Layout
        End Get
        Set(value As String)
            SetProperty(_Tipo_Layout, value)
        End Set
    End Property

    Private _CODIGO_MODELO As Integer
    Public Property CODIGO_MODELO As Integer
        Get
            Return _CODIGO_MODELO
        End Get
        Set(value As Integer)
            SetProperty(_CODIGO_MODELO, value)
        End Set
    End Property

    Private _Etiqueta_Altura As Decimal
    Public Property Etiqueta_Altura As Decimal
        Get
            Return _Etiqueta_Altura
        End Get
        Set(value As Decimal)
            SetProperty(_Etiqueta_Altura, value)
        End Set
    End Property

    Private _Etiqueta_Largura As Decimal
    Public Property Etiqueta_Largura As Decimal
        Get
            Return _Etiqueta_Largura
        End Get
        Set(value As Decimal)
            SetProperty(_Etiqueta_Largura, value)
        End Set
    End Property

    Private _Modelo_Etiqueta As String
    Public Property Modelo_Etiqueta As String
        Get
            Return _Modelo_Etiqueta
        End Get
        Set(value As String)
            SetProperty(_Modelo_Etiqueta, value)
        End Set
    End Property

    Private _Colunas As Integer
    Public Property Colunas As Integer
        Get
            Return _Colunas
        End Get
        Set(value As Integer)
            SetProperty(_Colunas, value)
        End Set
    End Property

End Class
