Imports JaltaRio_Classe_Dados

''' <summary>
''' A stored document (attachment) as the documents screens list and edit it: the file (Arquivo, in base 64) with its
''' name and kind (Tipo_Stream: 9999 image, 4 HTML, else the text control's format number), title, area, kind of
''' document (Tipo: Carta, E-mail, Fax, Folder, Propaganda, Site, Outros) and what it is attached to (a customer /
''' supplier or a movement). View_Documentos is its table.
''' </summary>
Public Class Documentos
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

    Private _Titulo As String
    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(value As String)
            SetProperty(_Titulo, value)
        End Set
    End Property

    Private _Arquivo As String
    Public Property Arquivo As String
        Get
            Return _Arquivo
        End Get
        Set(value As String)
            SetProperty(_Arquivo, value)
        End Set
    End Property

    Private _Nome_Arquivo As String
    Public Property Nome_Arquivo As String
        Get
            Return _Nome_Arquivo
        End Get
        Set(value As String)
            SetProperty(_Nome_Arquivo, value)
        End Set
    End Property

    Private _Tipo_Stream As String
    Public Property Tipo_Stream As String
        Get
            Return _Tipo_Stream
        End Get
        Set(value As String)
            SetProperty(_Tipo_Stream, value)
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

    Private _Ordem_Area As Integer
    Public Property Ordem_Area As Integer
        Get
            Return _Ordem_Area
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Area, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Movimento As Integer
    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Movimento, value)
        End Set
    End Property

    Private _Ordem_Prod_Serv As Integer
    Public Property Ordem_Prod_Serv As Integer
        Get
            Return _Ordem_Prod_Serv
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Prod_Serv, value)
        End Set
    End Property

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
        End Set
    End Property

    Private _Data_Cadastro As Date
    Public Property Data_Cadastro As Date
        Get
            Return _Data_Cadastro
        End Get
        Set(value As Date)
            SetProperty(_Data_Cadastro, value)
        End Set
    End Property

End Class
