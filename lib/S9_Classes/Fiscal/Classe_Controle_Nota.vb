''' <summary>
''' The note of a movement as the note sending's steps read it once generated (Classe_Movimento_Saida_Tela_Saida.CONTROLE_NOTA):
''' its number and the document of its addressee (the customer's CNPJ or CPF; "0": a consumer not identified).
''' </summary>
Public Class Classe_Controle_Nota

    Public Class Documento
        Public Property Numero_Movimento As Integer
    End Class

    Public Class Itens
        Public Property Documento_DT As New Documento
    End Class

    Public Class Destinatario
        Public Property CPF_CNPJ As String = ""
    End Class

    Public Property Itens_Documento As New Itens
    Public Property Documento_Destinatario As New Destinatario

End Class
