Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Funcionarios_Fotos: one of the photos of an employee (Posicao 0 to 4, 0 the
''' main one; Imagem: JPEG as base 64 text).
''' </summary>
Public Class Funcionarios_Fotos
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

    Private _Imagem As String
    Public Property Imagem As String
        Get
            Return _Imagem
        End Get
        Set(value As String)
            SetProperty(_Imagem, value)
        End Set
    End Property

    Private _Posicao As String
    Public Property Posicao As String
        Get
            Return _Posicao
        End Get
        Set(value As String)
            SetProperty(_Posicao, value)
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

End Class
