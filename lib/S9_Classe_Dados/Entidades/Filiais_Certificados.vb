Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Filiais_Certificados.
''' </summary>
Public Class Filiais_Certificados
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
    ''' <summary>Ordem of the branch the digital certificate is used by.</summary>
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Nome As String = ""
    ''' <summary>The certificate's subject.</summary>
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Numero_Serie As String = ""
    ''' <summary>The certificate's serial number.</summary>
    Public Property Numero_Serie As String
        Get
            Return _Numero_Serie
        End Get
        Set(value As String)
            SetProperty(_Numero_Serie, value)
        End Set
    End Property

    Private _Impressao_Digital As String = ""
    ''' <summary>The certificate's thumbprint (how it is found in the store).</summary>
    Public Property Impressao_Digital As String
        Get
            Return _Impressao_Digital
        End Get
        Set(value As String)
            SetProperty(_Impressao_Digital, value)
        End Set
    End Property

    Private _Validade As Date?
    ''' <summary>The last day the certificate is valid.</summary>
    Public Property Validade As Date?
        Get
            Return _Validade
        End Get
        Set(value As Date?)
            SetProperty(_Validade, value)
        End Set
    End Property

End Class
