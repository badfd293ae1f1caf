Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Filial_Complemento_Endereco: an address complement of a branch (Ordem_Filial), named by
''' Nome_Localidade.
''' </summary>
Public Class Filial_Complemento_Endereco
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

    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

    Private _Nome_Localidade As String
    Public Property Nome_Localidade As String
        Get
            Return _Nome_Localidade
        End Get
        Set(value As String)
            SetProperty(_Nome_Localidade, value)
        End Set
    End Property

    Private _Filial As Filiais
    <ForeignKey("Ordem_Filial")>
    Public Property Filial As Filiais
        Get
            Return _Filial
        End Get
        Set(value As Filiais)
            SetProperty(_Filial, value)
        End Set
    End Property

End Class
