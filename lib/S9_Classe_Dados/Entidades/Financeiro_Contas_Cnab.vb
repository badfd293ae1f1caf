Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table Financeiro_Contas_Cnab: the CNAB record of an account's slip (Ordem_Financeiro_Contas) to be
''' registered at the bank of its bank account, in the account's CNAB layout; once sent, the remittance it went in
''' (its number for the bank account, the file written and the day).
''' </summary>
Public Class Financeiro_Contas_Cnab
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

    ''' <summary>The record's key under the name the slip screens read (Ordem).</summary>
    <NotMapped>
    Public ReadOnly Property OID As Integer
        Get
            Return Ordem
        End Get
    End Property

    Private _Ordem_Financeiro_Contas As Integer
    Public Property Ordem_Financeiro_Contas As Integer
        Get
            Return _Ordem_Financeiro_Contas
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Financeiro_Contas, value)
        End Set
    End Property

    Private _Ordem_Conta_Bancaria As Integer
    Public Property Ordem_Conta_Bancaria As Integer
        Get
            Return _Ordem_Conta_Bancaria
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Bancaria, value)
        End Set
    End Property

    Private _Layout As Integer
    Public Property Layout As Integer
        Get
            Return _Layout
        End Get
        Set(value As Integer)
            SetProperty(_Layout, value)
        End Set
    End Property

    Private _Data_Geracao As Date?
    Public Property Data_Geracao As Date?
        Get
            Return _Data_Geracao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Geracao, value)
        End Set
    End Property

    ''' <summary>The number of the remittance the record went in (0 while not sent).</summary>
    Private _Numero_Remessa As Integer
    Public Property Numero_Remessa As Integer
        Get
            Return _Numero_Remessa
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Remessa, value)
        End Set
    End Property

    Private _Arquivo_Remessa As String
    Public Property Arquivo_Remessa As String
        Get
            Return _Arquivo_Remessa
        End Get
        Set(value As String)
            SetProperty(_Arquivo_Remessa, value)
        End Set
    End Property

    Private _Data_Remessa As Date?
    Public Property Data_Remessa As Date?
        Get
            Return _Data_Remessa
        End Get
        Set(value As Date?)
            SetProperty(_Data_Remessa, value)
        End Set
    End Property

End Class
