Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Carga_Tributaria: the approximate tax burden of an NCM or NBS code (Lei 12.741/2012), its federal,
''' state and municipal rates, of one state or of every state.
''' </summary>
Public Class Carga_Tributaria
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
    ''' <summary>The NCM or NBS code, digits only.</summary>
    Public Property Codigo As String
        Get
            Return _Codigo
        End Get
        Set(value As String)
            SetProperty(_Codigo, value)
        End Set
    End Property

    Private _Tipo As String
    ''' <summary>Which table the code is of: NCM (goods) or NBS (services).</summary>
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _UF As String
    ''' <summary>The state the rates are of (empty: the rates for every state).</summary>
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Aliquota_Nacional As Decimal
    ''' <summary>The federal rate (%) on national goods and services.</summary>
    Public Property Aliquota_Nacional As Decimal
        Get
            Return _Aliquota_Nacional
        End Get
        Set(value As Decimal)
            SetProperty(_Aliquota_Nacional, value)
        End Set
    End Property

    Private _Aliquota_Importado As Decimal
    ''' <summary>The federal rate (%) on imported goods.</summary>
    Public Property Aliquota_Importado As Decimal
        Get
            Return _Aliquota_Importado
        End Get
        Set(value As Decimal)
            SetProperty(_Aliquota_Importado, value)
        End Set
    End Property

    Private _Aliquota_Estadual As Decimal
    ''' <summary>The state rate (%).</summary>
    Public Property Aliquota_Estadual As Decimal
        Get
            Return _Aliquota_Estadual
        End Get
        Set(value As Decimal)
            SetProperty(_Aliquota_Estadual, value)
        End Set
    End Property

    Private _Aliquota_Municipal As Decimal
    ''' <summary>The municipal rate (%).</summary>
    Public Property Aliquota_Municipal As Decimal
        Get
            Return _Aliquota_Municipal
        End Get
        Set(value As Decimal)
            SetProperty(_Aliquota_Municipal, value)
        End Set
    End Property

End Class
