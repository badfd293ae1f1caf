Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Remarcacao_Precos_Regras.
''' </summary>
Public Class View_Remarcacao_Precos_Regras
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

    Private _Ordem_Remarcacao_Precos As Integer
    Public Property Ordem_Remarcacao_Precos As Integer
        Get
            Return _Ordem_Remarcacao_Precos
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Remarcacao_Precos, value)
        End Set
    End Property

    Private _Ordem_Tabela_Origem As Integer
    Public Property Ordem_Tabela_Origem As Integer
        Get
            Return _Ordem_Tabela_Origem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Origem, value)
        End Set
    End Property

    Private _Ordem_Tabela_Destino As Integer
    Public Property Ordem_Tabela_Destino As Integer
        Get
            Return _Ordem_Tabela_Destino
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Tabela_Destino, value)
        End Set
    End Property

    Private _Aum_Dim As Integer
    Public Property Aum_Dim As Integer
        Get
            Return _Aum_Dim
        End Get
        Set(value As Integer)
            SetProperty(_Aum_Dim, value)
        End Set
    End Property

    Private _Perc_Val As Integer
    Public Property Perc_Val As Integer
        Get
            Return _Perc_Val
        End Get
        Set(value As Integer)
            SetProperty(_Perc_Val, value)
        End Set
    End Property

    Private _Valor As Decimal
    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    Private _Arredonda_Valor As Integer
    Public Property Arredonda_Valor As Integer
        Get
            Return _Arredonda_Valor
        End Get
        Set(value As Integer)
            SetProperty(_Arredonda_Valor, value)
        End Set
    End Property

    Private _Local_Alteracao As Integer
    Public Property Local_Alteracao As Integer
        Get
            Return _Local_Alteracao
        End Get
        Set(value As Integer)
            SetProperty(_Local_Alteracao, value)
        End Set
    End Property

    Private _Nome_Tabela_Origem As String
    <NotMapped>
    Public Property Nome_Tabela_Origem As String
        Get
            Return _Nome_Tabela_Origem
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela_Origem, value)
        End Set
    End Property

    Private _Nome_Tabela_Destino As String
    <NotMapped>
    Public Property Nome_Tabela_Destino As String
        Get
            Return _Nome_Tabela_Destino
        End Get
        Set(value As String)
            SetProperty(_Nome_Tabela_Destino, value)
        End Set
    End Property

End Class
