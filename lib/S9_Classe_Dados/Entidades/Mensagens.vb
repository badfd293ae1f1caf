Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Mensagens.
''' </summary>
Public Class Mensagens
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

    Private _Ordem_Funcionario As Integer
    Public Property Ordem_Funcionario As Integer
        Get
            Return _Ordem_Funcionario
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Funcionario, value)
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

End Class
