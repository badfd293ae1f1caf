Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Documentos.
''' </summary>
Public Class View_Documentos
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

End Class
