Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Geral: the licence data of the installation (company, serial number, release codes, edition,
''' modules, expiry and user limit), one row with Ordem 1.
''' </summary>
Public Class Geral
    Inherits BindableBase

    Private _Ordem As Integer
    ''' <summary>Key of the row; the licence row is the one with Ordem 1.</summary>
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Nome_Empresa As String
    ''' <summary>Company name the licence is issued to.</summary>
    Public Property Nome_Empresa As String
        Get
            Return _Nome_Empresa
        End Get
        Set(value As String)
            SetProperty(_Nome_Empresa, value)
        End Set
    End Property

    Private _Cod_Empresa As String
    ''' <summary>Company code of the licence.</summary>
    Public Property Cod_Empresa As String
        Get
            Return _Cod_Empresa
        End Get
        Set(value As String)
            SetProperty(_Cod_Empresa, value)
        End Set
    End Property

    Private _Numero_Serie_Completo As String
    ''' <summary>Serial number as informed (its three parts together).</summary>
    Public Property Numero_Serie_Completo As String
        Get
            Return _Numero_Serie_Completo
        End Get
        Set(value As String)
            SetProperty(_Numero_Serie_Completo, value)
        End Set
    End Property

    Private _Numero_Serie_Fiscal_Completo As String
    ''' <summary>Serial number of the fiscal (front-of-store) module.</summary>
    Public Property Numero_Serie_Fiscal_Completo As String
        Get
            Return _Numero_Serie_Fiscal_Completo
        End Get
        Set(value As String)
            SetProperty(_Numero_Serie_Fiscal_Completo, value)
        End Set
    End Property

    Private _Codigo_Liberacao As String
    ''' <summary>Release code of the serial number.</summary>
    Public Property Codigo_Liberacao As String
        Get
            Return _Codigo_Liberacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Liberacao, value)
        End Set
    End Property

    Private _Codigo_Liberacao_Fiscal As String
    ''' <summary>Release code of the fiscal module.</summary>
    Public Property Codigo_Liberacao_Fiscal As String
        Get
            Return _Codigo_Liberacao_Fiscal
        End Get
        Set(value As String)
            SetProperty(_Codigo_Liberacao_Fiscal, value)
        End Set
    End Property

    Private _Modulos As Integer
    ''' <summary>Modules the licence covers, one bit each (Modulos_Sync codes).</summary>
    Public Property Modulos As Integer
        Get
            Return _Modulos
        End Get
        Set(value As Integer)
            SetProperty(_Modulos, value)
        End Set
    End Property

    Private _Corporate As Boolean
    ''' <summary>The licence is of the Corporate edition.</summary>
    Public Property Corporate As Boolean
        Get
            Return _Corporate
        End Get
        Set(value As Boolean)
            SetProperty(_Corporate, value)
        End Set
    End Property

    Private _Corporate_Plus As Boolean
    ''' <summary>The licence is of the Corporate Plus edition.</summary>
    Public Property Corporate_Plus As Boolean
        Get
            Return _Corporate_Plus
        End Get
        Set(value As Boolean)
            SetProperty(_Corporate_Plus, value)
        End Set
    End Property

    Private _Data_Validade_Corporate As Date?
    ''' <summary>Date the Corporate licence expires.</summary>
    Public Property Data_Validade_Corporate As Date?
        Get
            Return _Data_Validade_Corporate
        End Get
        Set(value As Date?)
            SetProperty(_Data_Validade_Corporate, value)
        End Set
    End Property

    Private _Usuarios As Integer
    ''' <summary>Number of users the licence allows at once (0: no limit given).</summary>
    Public Property Usuarios As Integer
        Get
            Return _Usuarios
        End Get
        Set(value As Integer)
            SetProperty(_Usuarios, value)
        End Set
    End Property

End Class
