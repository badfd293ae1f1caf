Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Destinadas_Notas.
''' </summary>
Public Class NFe_Destinadas_Notas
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

    Private _Chave_NFe As String
    Public Property Chave_NFe As String
        Get
            Return _Chave_NFe
        End Get
        Set(value As String)
            SetProperty(_Chave_NFe, value)
        End Set
    End Property

    Private _Codigo_Situacao_Manifestacao As String
    Public Property Codigo_Situacao_Manifestacao As String
        Get
            Return _Codigo_Situacao_Manifestacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Situacao_Manifestacao, value)
        End Set
    End Property

    Private _Codigo_Situacao_NFe As String
    Public Property Codigo_Situacao_NFe As String
        Get
            Return _Codigo_Situacao_NFe
        End Get
        Set(value As String)
            SetProperty(_Codigo_Situacao_NFe, value)
        End Set
    End Property

    Private _NFe_Zip As String
    Public Property NFe_Zip As String
        Get
            Return _NFe_Zip
        End Get
        Set(value As String)
            SetProperty(_NFe_Zip, value)
        End Set
    End Property

    Private _Tem_NFe As Boolean
    Public Property Tem_NFe As Boolean
        Get
            Return _Tem_NFe
        End Get
        Set(value As Boolean)
            SetProperty(_Tem_NFe, value)
        End Set
    End Property

    ''' <summary>The note's number, series and kind, its issuer (CNPJ / CPF, name, state), value and issue, as the summary received keeps them.</summary>
    Public Property Numero As String
    Public Property Serie As String
    Public Property Abreviacao_Tipo_NFe As String
    Public Property ID_Terceiro As String
    Public Property Nome_Terceiro As String
    Public Property Abreviacao_Estado_Terceiro As String
    Public Property Valor_Final As Decimal
    Public Property Data_Emissao_ISTR As Date?

    ''' <summary>The note's situation at the SEFAZ as a text (1 authorised, 2 denied, 3 cancelled).</summary>
    <NotMapped>
    Public ReadOnly Property Descricao_Situacao_NFe As String
        Get
            Select Case Codigo_Situacao_NFe
                Case "1" : Return "Autorizada"
                Case "2" : Return "Denegada"
                Case "3" : Return "Cancelada"
                Case Else : Return If(Codigo_Situacao_NFe, "")
            End Select
        End Get
    End Property

End Class
