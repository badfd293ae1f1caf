Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Cli_For.
''' </summary>
Public Class Cli_For
    Inherits Cli_For_Movimento

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
        End Set
    End Property

    Private _CNPJ As String
    Public Property CNPJ As String
        Get
            Return _CNPJ
        End Get
        Set(value As String)
            SetProperty(_CNPJ, value)
        End Set
    End Property

    Private _CPF As String
    Public Property CPF As String
        Get
            Return _CPF
        End Get
        Set(value As String)
            SetProperty(_CPF, value)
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

    Private _Comentarios_Gerente As String
    Public Property Comentarios_Gerente As String
        Get
            Return _Comentarios_Gerente
        End Get
        Set(value As String)
            SetProperty(_Comentarios_Gerente, value)
        End Set
    End Property

    Private _Complemento As String
    Public Property Complemento As String
        Get
            Return _Complemento
        End Get
        Set(value As String)
            SetProperty(_Complemento, value)
        End Set
    End Property

    Private _Endereco As String
    Public Property Endereco As String
        Get
            Return _Endereco
        End Get
        Set(value As String)
            SetProperty(_Endereco, value)
        End Set
    End Property

    Private _Fisica_Juridica As String
    Public Property Fisica_Juridica As String
        Get
            Return _Fisica_Juridica
        End Get
        Set(value As String)
            SetProperty(_Fisica_Juridica, value)
        End Set
    End Property

    Private _Numero As String
    Public Property Numero As String
        Get
            Return _Numero
        End Get
        Set(value As String)
            SetProperty(_Numero, value)
        End Set
    End Property

    Private _Ordem_Conta_Cobranca As Integer
    Public Property Ordem_Conta_Cobranca As Integer
        Get
            Return _Ordem_Conta_Cobranca
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Cobranca, value)
        End Set
    End Property

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

End Class
