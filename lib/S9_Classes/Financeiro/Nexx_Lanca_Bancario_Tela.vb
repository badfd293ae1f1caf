Imports JaltaRio_Classe_Dados

''' <summary>
''' A line of the bank reconciliation screen: a statement line or a recorded bank entry of the account, with whether the
''' entry is recorded (Lancado) and matched with the statement (Consolidado). Ordem: the recorded entry (0 when the
''' statement line has none yet).
''' </summary>
Public Class Nexx_Lanca_Bancario_Tela
    Inherits BindableBase

    Public Property Ordem As Integer
    Public Property Data_Lancamento As Date?
    Public Property Numero_Documento As String
    Public Property Descricao As String
    Public Property Valor_Lancamento As Decimal
    ''' <summary>The screen the recorded entry was written from (Nexxera: posted from a statement).</summary>
    Public Property Tela_Origem As String

    Private _Consolidado As Boolean
    Public Property Consolidado As Boolean
        Get
            Return _Consolidado
        End Get
        Set(value As Boolean)
            SetProperty(_Consolidado, value)
        End Set
    End Property

    Private _Lancado As Boolean
    Public Property Lancado As Boolean
        Get
            Return _Lancado
        End Get
        Set(value As Boolean)
            SetProperty(_Lancado, value)
        End Set
    End Property

End Class
