Imports JaltaRio_Classe_Dados

''' <summary>
''' A message of the chat between two employees (table View_Chat_Mensagens).
''' </summary>
Public Class View_Chat_Mensagens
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

    Private _Tipo As String
    Public Property Tipo As String
        Get
            Return _Tipo
        End Get
        Set(value As String)
            SetProperty(_Tipo, value)
        End Set
    End Property

    Private _Data As Date
    ''' <summary>When the message was written.</summary>
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(value As Date)
            SetProperty(_Data, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Remetente As Integer
    ''' <summary>The employee who wrote it.</summary>
    Public Property Ordem_Funcionario_Remetente As Integer
        Get
            Return _Ordem_Funcionario_Remetente
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Remetente, value)
        End Set
    End Property

    Private _Apelido_Remetente As String
    ''' <summary>The writer's nickname.</summary>
    Public Property Apelido_Remetente As String
        Get
            Return _Apelido_Remetente
        End Get
        Set(value As String)
            SetProperty(_Apelido_Remetente, value)
        End Set
    End Property

    Private _Ordem_Funcionario_Destinatario As Integer
    ''' <summary>The employee it was written to.</summary>
    Public Property Ordem_Funcionario_Destinatario As Integer
        Get
            Return _Ordem_Funcionario_Destinatario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario_Destinatario, value)
        End Set
    End Property

    Private _Apelido_Destinatario As String
    ''' <summary>The addressee's nickname.</summary>
    Public Property Apelido_Destinatario As String
        Get
            Return _Apelido_Destinatario
        End Get
        Set(value As String)
            SetProperty(_Apelido_Destinatario, value)
        End Set
    End Property

    Private _Mensagem As String
    ''' <summary>The text of the message.</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

    ''' <summary>The line a list shows of it: date, writer, addressee and text.</summary>
    Public Overrides Function ToString() As String
        Return Data.ToString("dd/MM/yyyy HH:mm") & "  " & Apelido_Remetente & " > " & Apelido_Destinatario & ": " & Mensagem
    End Function

End Class
