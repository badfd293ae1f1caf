Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table NFe_WebServices: the address of one SEFAZ web service (Servico: "Autorizacao_NFe",
''' "Status_Servico" ...) for a state, a model ("55"/"65") and an issuing mode (tpEmis).
''' </summary>
Public Class NFe_WebServices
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

    Private _UF As String
    Public Property UF As String
        Get
            Return _UF
        End Get
        Set(value As String)
            SetProperty(_UF, value)
        End Set
    End Property

    Private _Modelo As String
    Public Property Modelo As String
        Get
            Return _Modelo
        End Get
        Set(value As String)
            SetProperty(_Modelo, value)
        End Set
    End Property

    Private _Tipo_Emissao As Integer
    Public Property Tipo_Emissao As Integer
        Get
            Return _Tipo_Emissao
        End Get
        Set(value As Integer)
            SetProperty(_Tipo_Emissao, value)
        End Set
    End Property

    Private _Servico As String
    Public Property Servico As String
        Get
            Return _Servico
        End Get
        Set(value As String)
            SetProperty(_Servico, value)
        End Set
    End Property

    Private _URL As String
    Public Property URL As String
        Get
            Return _URL
        End Get
        Set(value As String)
            SetProperty(_URL, value)
        End Set
    End Property

End Class
