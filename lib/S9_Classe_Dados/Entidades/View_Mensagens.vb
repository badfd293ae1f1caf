Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Mensagens.
''' </summary>
Public Class View_Mensagens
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

    Private _Foto_Funcionario As String
    ''' <summary>The sender's photo, for the list.</summary>
    <NotMapped>
    Public Property Foto_Funcionario As String
        Get
            Return _Foto_Funcionario
        End Get
        Set(value As String)
            SetProperty(_Foto_Funcionario, value)
        End Set
    End Property

    Private _NView_Mensagens_Funcionarios As ICollection(Of View_Mensagens_Funcionarios) = New ObservableCollection(Of View_Mensagens_Funcionarios)
    ''' <summary>The copies of the message as the screens show and edit them (recipients being chosen included); read from View_Mensagens_Funcionarios.</summary>
    <NotMapped>
    Public Property NView_Mensagens_Funcionarios As ICollection(Of View_Mensagens_Funcionarios)
        Get
            Return _NView_Mensagens_Funcionarios
        End Get
        Set(value As ICollection(Of View_Mensagens_Funcionarios))
            SetProperty(_NView_Mensagens_Funcionarios, value)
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

    Private _Pasta_Atual As String
    ''' <summary>The folder of the copy of the employee reading the list.</summary>
    <NotMapped>
    Public Property Pasta_Atual As String
        Get
            Return _Pasta_Atual
        End Get
        Set(value As String)
            SetProperty(_Pasta_Atual, value)
        End Set
    End Property

    Private _View_Mensagens_Funcionarios As ICollection(Of View_Mensagens_Funcionarios) = New ObservableCollection(Of View_Mensagens_Funcionarios)
    Public Property View_Mensagens_Funcionarios As ICollection(Of View_Mensagens_Funcionarios)
        Get
            Return _View_Mensagens_Funcionarios
        End Get
        Set(value As ICollection(Of View_Mensagens_Funcionarios))
            SetProperty(_View_Mensagens_Funcionarios, value)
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

    Private _Texto_RTF As String
    Public Property Texto_RTF As String
        Get
            Return _Texto_RTF
        End Get
        Set(value As String)
            SetProperty(_Texto_RTF, value)
        End Set
    End Property

    Private _Texto As String
    ''' <summary>The plain text of the message (Texto_RTF without its formatting).</summary>
    Public Property Texto As String
        Get
            Return _Texto
        End Get
        Set(value As String)
            SetProperty(_Texto, value)
        End Set
    End Property

    Private _Data_Envio As Date
    Public Property Data_Envio As Date
        Get
            Return _Data_Envio
        End Get
        Set(value As Date)
            SetProperty(_Data_Envio, value)
        End Set
    End Property

    Private _Urgente As Boolean
    Public Property Urgente As Boolean
        Get
            Return _Urgente
        End Get
        Set(value As Boolean)
            SetProperty(_Urgente, value)
        End Set
    End Property

    ''' <summary>The copy of the message of the logged-in employee (folder, read, marked).</summary>
    Public ReadOnly Property Informacoes_Mensagem_Usuario_Logado As View_Mensagens_Funcionarios
        Get
            Dim Usuario = S9_Ambiente.Ambiente.Usuario_Atual.Instancia
            If Usuario Is Nothing OrElse NView_Mensagens_Funcionarios Is Nothing Then Return Nothing
            Dim Ordem_Usuario As Integer = CInt(Usuario.Ordem)
            Return NView_Mensagens_Funcionarios.FirstOrDefault(Function(F) F.Ordem_Funcionario = Ordem_Usuario)
        End Get
    End Property

End Class
