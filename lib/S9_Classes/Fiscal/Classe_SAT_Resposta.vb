''' <summary>
''' An answer of the SAT device as the SAT screens show it: "session|code|message|SEFAZ code|SEFAZ message|...",
''' its codes and messages read by Ler_Codigos; what follows them is read by each kind of answer.
''' </summary>
Public MustInherit Class Classe_SAT_Resposta
    Inherits JaltaRio_Classe_Dados.BindableBase

    Private _Codigo_Mensagem_Retorno As String = ""
    Private _Mensagem_Retorno As String = ""
    Private _Codigo_Mensagem_SEFAZ As String = ""
    Private _Mensagem_SEFAZ As String = ""

    Public Property Codigo_Mensagem_Retorno As String
        Get
            Return _Codigo_Mensagem_Retorno
        End Get
        Set(value As String)
            SetProperty(_Codigo_Mensagem_Retorno, value)
        End Set
    End Property

    Public Property Mensagem_Retorno As String
        Get
            Return _Mensagem_Retorno
        End Get
        Set(value As String)
            SetProperty(_Mensagem_Retorno, value)
        End Set
    End Property

    Public Property Codigo_Mensagem_SEFAZ As String
        Get
            Return _Codigo_Mensagem_SEFAZ
        End Get
        Set(value As String)
            SetProperty(_Codigo_Mensagem_SEFAZ, value)
        End Set
    End Property

    Public Property Mensagem_SEFAZ As String
        Get
            Return _Mensagem_SEFAZ
        End Get
        Set(value As String)
            SetProperty(_Mensagem_SEFAZ, value)
        End Set
    End Property

    ''' <summary>Reads the codes and messages of the answer; returns its part i ("" past its end).</summary>
    Protected Function Ler_Codigos(Resposta As String) As Func(Of Integer, String)
        Dim Partes = If(Resposta, "").Split("|"c)
        Dim Parte = Function(i As Integer) If(Partes.Length > i, Partes(i), "")
        Codigo_Mensagem_Retorno = Parte(1)
        Mensagem_Retorno = Parte(2)
        Codigo_Mensagem_SEFAZ = Parte(3)
        Mensagem_SEFAZ = Parte(4)
        Return Parte
    End Function

End Class
