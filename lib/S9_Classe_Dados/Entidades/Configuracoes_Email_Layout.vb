Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracoes_Email_Layout.
''' </summary>
Public Class Configuracoes_Email_Layout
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

    Private _Assunto As String
    Public Property Assunto As String
        Get
            Return _Assunto
        End Get
        Set(value As String)
            SetProperty(_Assunto, value)
        End Set
    End Property

    Private _Codigo_Configuracao As String
    Public Property Codigo_Configuracao As String
        Get
            Return _Codigo_Configuracao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Configuracao, value)
        End Set
    End Property

    Private _Controle_Email As String
    Public Property Controle_Email As String
        Get
            Return _Controle_Email
        End Get
        Set(value As String)
            SetProperty(_Controle_Email, value)
        End Set
    End Property

    Private _Nome_Configuracao As String
    Public Property Nome_Configuracao As String
        Get
            Return _Nome_Configuracao
        End Get
        Set(value As String)
            SetProperty(_Nome_Configuracao, value)
        End Set
    End Property

    Private _Texto_cabecalho As String
    ''' <summary>The first header text of the e-mail.</summary>
    Public Property Texto_cabecalho As String
        Get
            Return _Texto_cabecalho
        End Get
        Set(value As String)
            SetProperty(_Texto_cabecalho, value)
        End Set
    End Property

    Private _Texto_cabecalho2 As String
    ''' <summary>The second header text of the e-mail.</summary>
    Public Property Texto_cabecalho2 As String
        Get
            Return _Texto_cabecalho2
        End Get
        Set(value As String)
            SetProperty(_Texto_cabecalho2, value)
        End Set
    End Property

    Private _Texto_rodape As String
    ''' <summary>The footer text of the e-mail.</summary>
    Public Property Texto_rodape As String
        Get
            Return _Texto_rodape
        End Get
        Set(value As String)
            SetProperty(_Texto_rodape, value)
        End Set
    End Property

    Private _Configuracao_Padrao As Boolean
    ''' <summary>The layout taken by default for its kind of e-mail (one per kind).</summary>
    Public Property Configuracao_Padrao As Boolean
        Get
            Return _Configuracao_Padrao
        End Get
        Set(value As Boolean)
            SetProperty(_Configuracao_Padrao, value)
        End Set
    End Property

    Private _Exibir_Edicao_Layout As Boolean
    ''' <summary>Whether the sending screen shows the layout for editing before sending.</summary>
    Public Property Exibir_Edicao_Layout As Boolean
        Get
            Return _Exibir_Edicao_Layout
        End Get
        Set(value As Boolean)
            SetProperty(_Exibir_Edicao_Layout, value)
        End Set
    End Property

End Class
