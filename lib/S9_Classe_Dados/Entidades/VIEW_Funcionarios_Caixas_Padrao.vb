Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table VIEW_Funcionarios_Caixas_Padrao.
''' </summary>
Public Class VIEW_Funcionarios_Caixas_Padrao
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

    Private _Associacao_Caixa As Object
    <NotMapped>
    Public Property Associacao_Caixa As Object
        Get
            Return _Associacao_Caixa
        End Get
        Set(value As Object)
            SetProperty(_Associacao_Caixa, value)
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

    Private _Associacao_Filial As Object
    ''' <summary>The branch of the row (its code and name), shown beside the register.</summary>
    <NotMapped>
    Public Property Associacao_Filial As Object
        Get
            Return _Associacao_Filial
        End Get
        Set(value As Object)
            SetProperty(_Associacao_Filial, value)
        End Set
    End Property

End Class
