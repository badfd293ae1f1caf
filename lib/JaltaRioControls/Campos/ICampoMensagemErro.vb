''' <summary>Os campos que mostram no próprio controle a mensagem de um valor que falta ou está errado.</summary>
Public Interface ICampoMensagemErro
    Property Mensagem_Erro As String
End Interface
