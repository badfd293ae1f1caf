Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' An e-mail as it is built before it is sent: the e-mail server settings it goes with (Ordem_Configuracao_Email)
''' and its message in HTML, which carries the picture of those settings when they have one.
''' </summary>
Public Class Classe_Email_Envio_Detalhado
    Inherits BindableBase

    Private _Ordem_Configuracao_Email As Integer
    Private _Mensagem_HTML As String = ""

    Public Property Ordem_Configuracao_Email As Integer
        Get
            Return _Ordem_Configuracao_Email
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Configuracao_Email, value)
        End Set
    End Property

    Public Property Mensagem_HTML As String
        Get
            Return _Mensagem_HTML
        End Get
        Set(value As String)
            SetProperty(_Mensagem_HTML, If(value, ""))
        End Set
    End Property

    ''' <summary>The picture of the e-mail settings (a JPEG in Base64; "" when they have none).</summary>
    Public Function Retorna_Imagem_Configuracao() As String
        If Ordem_Configuracao_Email = 0 Then Return ""
        Dim Ordem = Ordem_Configuracao_Email
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Return If(Contexto.Set(Of Configuracoes_Email)().Where(Function(C) C.Ordem = Ordem).Select(Function(C) C.Imagem_Banco).FirstOrDefault(), "")
        End Using
    End Function

    ''' <summary>The message becomes Html with the picture of the e-mail settings at its end.</summary>
    Public Sub Carrega_Mensagem_Email_Com_Imagem(Html As String)
        Mensagem_HTML = Html_Com_Imagem(Html, Retorna_Imagem_Configuracao())
    End Sub

    ''' <summary>The HTML with the JPEG (Base64) shown at the end of its body ("" picture: the HTML as it is).</summary>
    Public Shared Function Html_Com_Imagem(Html As String, Imagem_Base64 As String) As String
        Html = If(Html, "")
        If String.IsNullOrEmpty(Imagem_Base64) Then Return Html
        Dim Imagem = "<p><img src=""data:image/jpeg;base64," & Imagem_Base64 & """ /></p>"
        Dim Fim_Corpo = Html.LastIndexOf("</body>", StringComparison.OrdinalIgnoreCase)
        Return If(Fim_Corpo < 0, Html & Imagem, Html.Insert(Fim_Corpo, Imagem))
    End Function

End Class
