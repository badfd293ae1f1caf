Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Parametros_Fiscal: the fiscal parameters of an installation of the fiscal (front-of-store) program:
''' its branch and state, whether it only registers (no fiscal printer), the printer's data, its cash register and TEF.
''' </summary>
Public Class Parametros_Fiscal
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
        End Set
    End Property

    Private _Somente_Cadastro As Boolean
    Public Property Somente_Cadastro As Boolean
        Get
            Return _Somente_Cadastro
        End Get
        Set(value As Boolean)
            SetProperty(_Somente_Cadastro, value)
        End Set
    End Property

    Private _Marca As String
    Public Property Marca As String
        Get
            Return _Marca
        End Get
        Set(value As String)
            SetProperty(_Marca, value)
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

    Private _Numero_Serie As String
    Public Property Numero_Serie As String
        Get
            Return _Numero_Serie
        End Get
        Set(value As String)
            SetProperty(_Numero_Serie, value)
        End Set
    End Property

    Private _MF_Adicional As String
    Public Property MF_Adicional As String
        Get
            Return _MF_Adicional
        End Get
        Set(value As String)
            SetProperty(_MF_Adicional, value)
        End Set
    End Property

    Private _Data_SB As Date?
    Public Property Data_SB As Date?
        Get
            Return _Data_SB
        End Get
        Set(value As Date?)
            SetProperty(_Data_SB, value)
        End Set
    End Property

    Private _Caixa_ECF As Integer
    Public Property Caixa_ECF As Integer
        Get
            Return _Caixa_ECF
        End Get
        Set(value As Integer)
            SetProperty(_Caixa_ECF, value)
        End Set
    End Property

    Private _Utilizo_TEF As Boolean
    Public Property Utilizo_TEF As Boolean
        Get
            Return _Utilizo_TEF
        End Get
        Set(value As Boolean)
            SetProperty(_Utilizo_TEF, value)
        End Set
    End Property

End Class
