''' <summary>The register of the messages printed on the invoice (code, text, Inativo).</summary>
Public Class UC_Cadastro_Mensagem_Nota
    Inherits UC_Cadastro_Basico_Inativo
End Class
