Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Logradouros_Detalhe.
''' </summary>
Public Class Logradouros_Detalhe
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

    Private _Bairro As String
    Public Property Bairro As String
        Get
            Return _Bairro
        End Get
        Set(value As String)
            SetProperty(_Bairro, value)
        End Set
    End Property

    Private _Cep As String
    Public Property Cep As String
        Get
            Return _Cep
        End Get
        Set(value As String)
            SetProperty(_Cep, value)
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

    Private _Estado As String
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            SetProperty(_Estado, value)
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

    ''' <summary>The street type and name together ("Rua" and "A" give "Rua A").</summary>
    Public ReadOnly Property Tipo_Endereco As String
        Get
            Return (If(Tipo, "") & " " & If(Endereco, "")).Trim()
        End Get
    End Property

End Class
