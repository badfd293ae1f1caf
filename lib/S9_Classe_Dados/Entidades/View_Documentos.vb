Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Row of the table View_Documentos: a stored document (the columns are those of Documentos).
''' </summary>
Public Class View_Documentos
    Inherits Documentos

    Private _Data_Alterar As Date?
    ''' <summary>The date by which the document is to be changed (set by the documents maintenance): once past, it is expired.</summary>
    Public Property Data_Alterar As Date?
        Get
            Return _Data_Alterar
        End Get
        Set(value As Date?)
            SetProperty(_Data_Alterar, value)
        End Set
    End Property

#Region "As the documents manager lists it"
    ''' <summary>The kind of document (Tipo: Carta, E-mail ...).</summary>
    <NotMapped>
    Public ReadOnly Property Tipo_Apresentacao_View As String
        Get
            Return Tipo
        End Get
    End Property

    ''' <summary>The title of the document.</summary>
    <NotMapped>
    Public ReadOnly Property Nome_Apresentação As String
        Get
            Return Titulo
        End Get
    End Property

    ''' <summary>The date the document was stored.</summary>
    <NotMapped>
    Public ReadOnly Property Data_Movimento_String As String
        Get
            Return Data_Cadastro.ToString("dd/MM/yyyy")
        End Get
    End Property

    Private _Login_Usuario As String
    ''' <summary>The login (nickname) of the employee who stored it (read by the documents maintenance's search).</summary>
    <NotMapped>
    Public Property Login_Usuario As String
        Get
            Return _Login_Usuario
        End Get
        Set(value As String)
            SetProperty(_Login_Usuario, value)
        End Set
    End Property

    Private _Operacao As String
    ''' <summary>The operation of the movement it is attached to (read by the documents maintenance's search; blank for none).</summary>
    <NotMapped>
    Public Property Operacao As String
        Get
            Return _Operacao
        End Get
        Set(value As String)
            SetProperty(_Operacao, value)
        End Set
    End Property
#End Region
End Class
