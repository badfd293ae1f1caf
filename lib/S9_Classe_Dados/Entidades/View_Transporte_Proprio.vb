Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Transporte_Proprio: a delivery trip of one of the branch's own vehicles (plate, capacity, carrier, driver, situation) with the sales it carries.
''' </summary>
Public Class View_Transporte_Proprio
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

    Private _Ordem_Frete As Integer
    Public Property Ordem_Frete As Integer
        Get
            Return _Ordem_Frete
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Frete, value)
        End Set
    End Property

    Private _Situacao As String
    Public Property Situacao As String
        Get
            Return _Situacao
        End Get
        Set(value As String)
            SetProperty(_Situacao, value)
        End Set
    End Property

    Private _Placa As String
    Public Property Placa As String
        Get
            Return _Placa
        End Get
        Set(value As String)
            SetProperty(_Placa, value)
        End Set
    End Property

    Private _Capacidade As Decimal
    Public Property Capacidade As Decimal
        Get
            Return _Capacidade
        End Get
        Set(value As Decimal)
            SetProperty(_Capacidade, value)
        End Set
    End Property

    Private _Transportadora_Codigo As String
    Public Property Transportadora_Codigo As String
        Get
            Return _Transportadora_Codigo
        End Get
        Set(value As String)
            SetProperty(_Transportadora_Codigo, value)
        End Set
    End Property

    Private _Transportadora_Nome As String
    Public Property Transportadora_Nome As String
        Get
            Return _Transportadora_Nome
        End Get
        Set(value As String)
            SetProperty(_Transportadora_Nome, value)
        End Set
    End Property

    Private _Motorista_Codigo As String
    Public Property Motorista_Codigo As String
        Get
            Return _Motorista_Codigo
        End Get
        Set(value As String)
            SetProperty(_Motorista_Codigo, value)
        End Set
    End Property

    Private _Motorista_Nome As String
    Public Property Motorista_Nome As String
        Get
            Return _Motorista_Nome
        End Get
        Set(value As String)
            SetProperty(_Motorista_Nome, value)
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

    Private _Placa_UF As String
    Public Property Placa_UF As String
        Get
            Return _Placa_UF
        End Get
        Set(value As String)
            SetProperty(_Placa_UF, value)
        End Set
    End Property

    Private _RNTC As String
    Public Property RNTC As String
        Get
            Return _RNTC
        End Get
        Set(value As String)
            SetProperty(_RNTC, value)
        End Set
    End Property

    Private _Volume As Decimal
    Public Property Volume As Decimal
        Get
            Return _Volume
        End Get
        Set(value As Decimal)
            SetProperty(_Volume, value)
        End Set
    End Property

    Private _Peso As Decimal
    Public Property Peso As Decimal
        Get
            Return _Peso
        End Get
        Set(value As Decimal)
            SetProperty(_Peso, value)
        End Set
    End Property

    Private _Ordem_Responsavel As Integer
    Public Property Ordem_Responsavel As Integer
        Get
            Return _Ordem_Responsavel
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Responsavel, value)
        End Set
    End Property

    Private _Observacao As String
    Public Property Observacao As String
        Get
            Return _Observacao
        End Get
        Set(value As String)
            SetProperty(_Observacao, value)
        End Set
    End Property

    Private _Lista_Movimento_Entrega As System.Collections.ObjectModel.ObservableCollection(Of View_Movimento_Entrega)
    <NotMapped>
    Public Property Lista_Movimento_Entrega As System.Collections.ObjectModel.ObservableCollection(Of View_Movimento_Entrega)
        Get
            Return _Lista_Movimento_Entrega
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of View_Movimento_Entrega))
            SetProperty(_Lista_Movimento_Entrega, value)
        End Set
    End Property

    ''' <summary>Shows the trip's values again (after its sales changed).</summary>
    Public Sub Atualiza()
        Envia_Propriedade_Alterada("")
    End Sub

End Class
