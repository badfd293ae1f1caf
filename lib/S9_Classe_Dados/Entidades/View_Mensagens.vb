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

    Private _Foto_Funcionario As Byte()
    Public Property Foto_Funcionario As Byte()
        Get
            Return _Foto_Funcionario
        End Get
        Set(value As Byte())
            SetProperty(_Foto_Funcionario, value)
        End Set
    End Property

    Private _Informacoes_Mensagem_Usuario_Logado As String
    Public Property Informacoes_Mensagem_Usuario_Logado As String
        Get
            Return _Informacoes_Mensagem_Usuario_Logado
        End Get
        Set(value As String)
            SetProperty(_Informacoes_Mensagem_Usuario_Logado, value)
        End Set
    End Property

    Private _NView_Mensagens_Funcionarios As ICollection(Of View_Mensagens_Funcionarios) = New ObservableCollection(Of View_Mensagens_Funcionarios)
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

End Class
