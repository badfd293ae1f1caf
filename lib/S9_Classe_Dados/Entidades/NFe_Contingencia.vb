Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_Contingencia.
''' </summary>
Public Class NFe_Contingencia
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

    Private _Justificativa As String
    Public Property Justificativa As String
        Get
            Return _Justificativa
        End Get
        Set(value As String)
            SetProperty(_Justificativa, value)
        End Set
    End Property

    Private _Tipo_Contingencia As String
    Public Property Tipo_Contingencia As String
        Get
            Return _Tipo_Contingencia
        End Get
        Set(value As String)
            SetProperty(_Tipo_Contingencia, value)
        End Set
    End Property

    ''' <summary>When the mode was chosen.</summary>
    Private _Data As Date
    Public Property Data As Date
        Get
            Return _Data
        End Get
        Set(value As Date)
            SetProperty(_Data, value)
        End Set
    End Property

    ''' <summary>"55" (NF-e) or "65" (NFC-e): the document the mode applies to.</summary>
    Private _Modelo As String
    Public Property Modelo As String
        Get
            Return _Modelo
        End Get
        Set(value As String)
            SetProperty(_Modelo, value)
        End Set
    End Property

    ''' <summary>The branch that issues in this mode.</summary>
    Private _Ordem_Filial As Integer
    Public Property Ordem_Filial As Integer
        Get
            Return _Ordem_Filial
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Filial, value)
        End Set
    End Property

End Class
