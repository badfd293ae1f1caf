Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Configuracoes_Tabelas_Divisao.
''' </summary>
Public Class View_Configuracoes_Tabelas_Divisao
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

    Private _Ordem_Configuracao_Tabela As Integer
    Public Property Ordem_Configuracao_Tabela As Integer
        Get
            Return _Ordem_Configuracao_Tabela
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Configuracao_Tabela, value)
        End Set
    End Property

    Private _Numero_Parcela As Integer
    Public Property Numero_Parcela As Integer
        Get
            Return _Numero_Parcela
        End Get
        Set(value As Integer)
            SetProperty(_Numero_Parcela, value)
        End Set
    End Property

    Private _Tipo_Intervalo As String
    Public Property Tipo_Intervalo As String
        Get
            Return _Tipo_Intervalo
        End Get
        Set(value As String)
            SetProperty(_Tipo_Intervalo, value)
        End Set
    End Property

    Private _Qtde_Intervalo As Integer
    Public Property Qtde_Intervalo As Integer
        Get
            Return _Qtde_Intervalo
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Intervalo, value)
        End Set
    End Property

    Private _Percentual_Sobre_Total As Decimal
    Public Property Percentual_Sobre_Total As Decimal
        Get
            Return _Percentual_Sobre_Total
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_Sobre_Total, value)
        End Set
    End Property

    Private _Tipo_Intervalo_Primeira As String
    Public Property Tipo_Intervalo_Primeira As String
        Get
            Return _Tipo_Intervalo_Primeira
        End Get
        Set(value As String)
            SetProperty(_Tipo_Intervalo_Primeira, value)
        End Set
    End Property

    Private _Qtde_Primeira_Parcela As Integer
    Public Property Qtde_Primeira_Parcela As Integer
        Get
            Return _Qtde_Primeira_Parcela
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Primeira_Parcela, value)
        End Set
    End Property

    Private _Tipo_Intervalo_Demais As String
    Public Property Tipo_Intervalo_Demais As String
        Get
            Return _Tipo_Intervalo_Demais
        End Get
        Set(value As String)
            SetProperty(_Tipo_Intervalo_Demais, value)
        End Set
    End Property

    Private _Qtde_Parcelas As Integer
    Public Property Qtde_Parcelas As Integer
        Get
            Return _Qtde_Parcelas
        End Get
        Set(value As Integer)
            SetProperty(_Qtde_Parcelas, value)
        End Set
    End Property

End Class
