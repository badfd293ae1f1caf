Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Financeiro_Cobranca_Passos.
''' </summary>
Public Class View_Financeiro_Cobranca_Passos
    Inherits View_Financeiro_Cobranca_PassosBase

    Private _Data_Vencimento As Date?
    Public Property Data_Vencimento As Date?
        Get
            Return _Data_Vencimento
        End Get
        Set(value As Date?)
            SetProperty(_Data_Vencimento, value)
        End Set
    End Property

    Private _Descricao As String
    Public Property Descricao As String
        Get
            Return _Descricao
        End Get
        Set(value As String)
            SetProperty(_Descricao, value)
        End Set
    End Property

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            SetProperty(_ID, value)
        End Set
    End Property

    Private _Nome_Cliente As String
    Public Property Nome_Cliente As String
        Get
            Return _Nome_Cliente
        End Get
        Set(value As String)
            SetProperty(_Nome_Cliente, value)
        End Set
    End Property

    Private _Ordem_Cli_For As Integer
    Public Property Ordem_Cli_For As Integer
        Get
            Return _Ordem_Cli_For
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Cli_For, value)
        End Set
    End Property

    Private _Ordem_Conta As Integer
    Public Property Ordem_Conta As Integer
        Get
            Return _Ordem_Conta
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta, value)
        End Set
    End Property

    Private _Ordem_Conta_Pagar As Integer
    Public Property Ordem_Conta_Pagar As Integer
        Get
            Return _Ordem_Conta_Pagar
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Conta_Pagar, value)
        End Set
    End Property

    Private _Ordem_Filial_Conta_Pagar As Integer
    Public Property Ordem_Filial_Conta_Pagar As Integer
        Get
            Return _Ordem_Filial_Conta_Pagar
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial_Conta_Pagar, value)
        End Set
    End Property

    Private _Passo_Passos_Cobranca As String
    Public Property Passo_Passos_Cobranca As String
        Get
            Return _Passo_Passos_Cobranca
        End Get
        Set(value As String)
            SetProperty(_Passo_Passos_Cobranca, value)
        End Set
    End Property

    Private _Tela_Origem As String
    Public Property Tela_Origem As String
        Get
            Return _Tela_Origem
        End Get
        Set(value As String)
            SetProperty(_Tela_Origem, value)
        End Set
    End Property

    Private _Tipo_Conta_Pagar As String
    Public Property Tipo_Conta_Pagar As String
        Get
            Return _Tipo_Conta_Pagar
        End Get
        Set(value As String)
            SetProperty(_Tipo_Conta_Pagar, value)
        End Set
    End Property

    Private _Valor_Base As Decimal
    Public Property Valor_Base As Decimal
        Get
            Return _Valor_Base
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Base, value)
        End Set
    End Property

    Private _Tipo_Passo_Cobranca As String
    ''' <summary>The kind of step (code of Passos_Cobranca, as Grupos_Passos_Cobranca_Itens.Tipo_Passo).</summary>
    Public Property Tipo_Passo_Cobranca As String
        Get
            Return _Tipo_Passo_Cobranca
        End Get
        Set(value As String)
            SetProperty(_Tipo_Passo_Cobranca, value)
        End Set
    End Property

    Private _Ordem_Grupo_Item As Integer
    ''' <summary>The step of the group (Grupos_Passos_Cobranca_Itens) this row is.</summary>
    Public Property Ordem_Grupo_Item As Integer
        Get
            Return _Ordem_Grupo_Item
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Grupo_Item, value)
        End Set
    End Property

    Private _Data_Prevista As Date?
    ''' <summary>When the step is due.</summary>
    Public Property Data_Prevista As Date?
        Get
            Return _Data_Prevista
        End Get
        Set(value As Date?)
            SetProperty(_Data_Prevista, value)
        End Set
    End Property

    Private _Concluido As Boolean
    ''' <summary>The step was taken (or skipped, or the collection suspended).</summary>
    Public Property Concluido As Boolean
        Get
            Return _Concluido
        End Get
        Set(value As Boolean)
            SetProperty(_Concluido, value)
        End Set
    End Property

    Private _Data_Conclusao As Date?
    ''' <summary>When the step was taken.</summary>
    Public Property Data_Conclusao As Date?
        Get
            Return _Data_Conclusao
        End Get
        Set(value As Date?)
            SetProperty(_Data_Conclusao, value)
        End Set
    End Property

    Private _Historico As String
    ''' <summary>What was done or agreed on the step.</summary>
    Public Property Historico As String
        Get
            Return _Historico
        End Get
        Set(value As String)
            SetProperty(_Historico, value)
        End Set
    End Property

    Private _Ordem_Responsavel As Integer
    ''' <summary>The employee in charge of the collection of the account.</summary>
    Public Property Ordem_Responsavel As Integer
        Get
            Return _Ordem_Responsavel
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Responsavel, value)
        End Set
    End Property

    ''' <summary>The name of the step (as the searches show it).</summary>
    Public ReadOnly Property Nome_Passo_Cobranca As String
        Get
            Return Passo_Passos_Cobranca
        End Get
    End Property

    ''' <summary>How many days the account is past its due date (0 when not yet due).</summary>
    Public ReadOnly Property Dias_Atraso As Integer
        Get
            If Not Data_Vencimento.HasValue Then Return 0
            Return Math.Max(0, CInt((Date.Today - Data_Vencimento.Value.Date).TotalDays))
        End Get
    End Property

    ''' <summary>What was received of the account, the days since it was received and its value updated to today, as the searches show them (not stored).</summary>
    Private _Valor_Recebido As Decimal
    <NotMapped>
    Public Property Valor_Recebido As Decimal
        Get
            Return _Valor_Recebido
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Recebido, value)
        End Set
    End Property

    Private _Dias_Recebido As Integer
    <NotMapped>
    Public Property Dias_Recebido As Integer
        Get
            Return _Dias_Recebido
        End Get
        Set(value As Integer)
            SetProperty(_Dias_Recebido, value)
        End Set
    End Property

    Private _Valor_Atualizado As Decimal
    <NotMapped>
    Public Property Valor_Atualizado As Decimal
        Get
            Return _Valor_Atualizado
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Atualizado, value)
        End Set
    End Property

End Class
