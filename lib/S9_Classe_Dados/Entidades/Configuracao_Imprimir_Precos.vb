Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Configuracao_Imprimir_Precos: a price list layout saved by name, with its paper (Formato_Papel),
''' the space between its columns in cm and its columns (NView_Campos_Imprimir_Preco).
''' </summary>
Public Class Configuracao_Imprimir_Precos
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

    Private _Nome As String
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

    Private _Formato_Papel As String
    Public Property Formato_Papel As String
        Get
            Return _Formato_Papel
        End Get
        Set(value As String)
            SetProperty(_Formato_Papel, value)
        End Set
    End Property

    Private _Espaco_Entre_Colunas As Decimal
    Public Property Espaco_Entre_Colunas As Decimal
        Get
            Return _Espaco_Entre_Colunas
        End Get
        Set(value As Decimal)
            SetProperty(_Espaco_Entre_Colunas, value)
        End Set
    End Property

    Private _NView_Campos_Imprimir_Preco As ICollection(Of Campos_Imprimir_Preco) = New ObservableCollection(Of Campos_Imprimir_Preco)
    Public Property NView_Campos_Imprimir_Preco As ICollection(Of Campos_Imprimir_Preco)
        Get
            Return _NView_Campos_Imprimir_Preco
        End Get
        Set(value As ICollection(Of Campos_Imprimir_Preco))
            SetProperty(_NView_Campos_Imprimir_Preco, value)
        End Set
    End Property

End Class
