Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Email.
''' </summary>
Public Class Configuracoes_Email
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

    Private _Configuracao As String
    Public Property Configuracao As String
        Get
            Return _Configuracao
        End Get
        Set(value As String)
            SetProperty(_Configuracao, value)
        End Set
    End Property

    Private _Firewall_Senha As String
    Public Property Firewall_Senha As String
        Get
            Return _Firewall_Senha
        End Get
        Set(value As String)
            SetProperty(_Firewall_Senha, value)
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

    Private _Senha As String
    Public Property Senha As String
        Get
            Return _Senha
        End Get
        Set(value As String)
            SetProperty(_Senha, value)
        End Set
    End Property

    Private _Imagem_Banco As String
    ''' <summary>The picture the e-mails sent with these settings carry (a JPEG in Base64; "" when none).</summary>
    Public Property Imagem_Banco As String
        Get
            Return _Imagem_Banco
        End Get
        Set(value As String)
            SetProperty(_Imagem_Banco, value)
        End Set
    End Property

End Class
