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

    Private _Email As String
    ''' <summary>The sender's address, to which the answers come.</summary>
    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(value As String)
            SetProperty(_Email, value)
        End Set
    End Property

    Private _Servidor As String
    ''' <summary>The SMTP server the e-mails leave through.</summary>
    Public Property Servidor As String
        Get
            Return _Servidor
        End Get
        Set(value As String)
            SetProperty(_Servidor, value)
        End Set
    End Property

    Private _Porta As Integer
    ''' <summary>The SMTP server's port (0: the usual one, 465 with SSL, 25 without).</summary>
    Public Property Porta As Integer
        Get
            Return _Porta
        End Get
        Set(value As Integer)
            SetProperty(_Porta, value)
        End Set
    End Property

    Private _SSL As Boolean
    ''' <summary>Whether the connection to the SMTP server is encrypted (SSL/TLS).</summary>
    Public Property SSL As Boolean
        Get
            Return _SSL
        End Get
        Set(value As Boolean)
            SetProperty(_SSL, value)
        End Set
    End Property

    Private _Autenticacao As Boolean
    ''' <summary>Whether the SMTP server asks for a login.</summary>
    Public Property Autenticacao As Boolean
        Get
            Return _Autenticacao
        End Get
        Set(value As Boolean)
            SetProperty(_Autenticacao, value)
        End Set
    End Property

    Private _Tipo_Autenticacao As String
    ''' <summary>How the login is made (Classe_Configuracoes_Email.Tipos_Autenticacao: user and password, or the Windows user).</summary>
    Public Property Tipo_Autenticacao As String
        Get
            Return _Tipo_Autenticacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Autenticacao, value)
        End Set
    End Property

    Private _Usuario As String
    ''' <summary>The SMTP login (with Senha).</summary>
    Public Property Usuario As String
        Get
            Return _Usuario
        End Get
        Set(value As String)
            SetProperty(_Usuario, value)
        End Set
    End Property

    Private _Firewall As Boolean
    ''' <summary>Whether the e-mails leave through a firewall (proxy).</summary>
    Public Property Firewall As Boolean
        Get
            Return _Firewall
        End Get
        Set(value As Boolean)
            SetProperty(_Firewall, value)
        End Set
    End Property

    Private _Tipo_Firewall As String
    ''' <summary>The kind of firewall (Classe_Configuracoes_Email.Tipos_Firewall).</summary>
    Public Property Tipo_Firewall As String
        Get
            Return _Tipo_Firewall
        End Get
        Set(value As String)
            SetProperty(_Tipo_Firewall, value)
        End Set
    End Property

    Private _Firewall_Servidor As String
    ''' <summary>The firewall's address.</summary>
    Public Property Firewall_Servidor As String
        Get
            Return _Firewall_Servidor
        End Get
        Set(value As String)
            SetProperty(_Firewall_Servidor, value)
        End Set
    End Property

    Private _Firewall_Porta As Integer
    ''' <summary>The firewall's port.</summary>
    Public Property Firewall_Porta As Integer
        Get
            Return _Firewall_Porta
        End Get
        Set(value As Integer)
            SetProperty(_Firewall_Porta, value)
        End Set
    End Property

    Private _Firewall_Autenticacao As Boolean
    ''' <summary>Whether the firewall asks for a login.</summary>
    Public Property Firewall_Autenticacao As Boolean
        Get
            Return _Firewall_Autenticacao
        End Get
        Set(value As Boolean)
            SetProperty(_Firewall_Autenticacao, value)
        End Set
    End Property

    Private _Firewall_Usuario As String
    ''' <summary>The firewall login (with Firewall_Senha).</summary>
    Public Property Firewall_Usuario As String
        Get
            Return _Firewall_Usuario
        End Get
        Set(value As String)
            SetProperty(_Firewall_Usuario, value)
        End Set
    End Property

    Private _Confirmacao_Leitura_E_Mail As Boolean
    ''' <summary>Whether the e-mails ask the receiver for a read receipt.</summary>
    Public Property Confirmacao_Leitura_E_Mail As Boolean
        Get
            Return _Confirmacao_Leitura_E_Mail
        End Get
        Set(value As Boolean)
            SetProperty(_Confirmacao_Leitura_E_Mail, value)
        End Set
    End Property

    Private _Utilizar_Envio_Erro As Boolean
    ''' <summary>Whether these settings send the program's error reports.</summary>
    Public Property Utilizar_Envio_Erro As Boolean
        Get
            Return _Utilizar_Envio_Erro
        End Get
        Set(value As Boolean)
            SetProperty(_Utilizar_Envio_Erro, value)
        End Set
    End Property

    Private _Enviar_HTML As Boolean
    ''' <summary>Whether the e-mails go as HTML.</summary>
    Public Property Enviar_HTML As Boolean
        Get
            Return _Enviar_HTML
        End Get
        Set(value As Boolean)
            SetProperty(_Enviar_HTML, value)
        End Set
    End Property

    Private _Enviar_HTML_Imagem As Boolean
    ''' <summary>Whether the e-mails go as HTML with the picture (Imagem_Banco).</summary>
    Public Property Enviar_HTML_Imagem As Boolean
        Get
            Return _Enviar_HTML_Imagem
        End Get
        Set(value As Boolean)
            SetProperty(_Enviar_HTML_Imagem, value)
        End Set
    End Property

    Private _Email_Pasta_Anexo_Boletos As String
    ''' <summary>The folder the files attached to the e-mails are written to before sending.</summary>
    Public Property Email_Pasta_Anexo_Boletos As String
        Get
            Return _Email_Pasta_Anexo_Boletos
        End Get
        Set(value As String)
            SetProperty(_Email_Pasta_Anexo_Boletos, value)
        End Set
    End Property

End Class
