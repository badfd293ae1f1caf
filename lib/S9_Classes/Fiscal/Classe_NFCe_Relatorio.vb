''' <summary>
''' Report of the NFC-e (model 65) issued by a branch in a period: the report of the NF-e issued
''' (Classe_NFe_Relatorio) read for the consumer's notes.
''' </summary>
Public Class Classe_NFCe_Relatorio
    Inherits Classe_NFe_Relatorio

    Public Overrides ReadOnly Property Modelo As String = "65"
    Public Overrides ReadOnly Property Titulo As String = "NFC-e Emitidas"

    Public Sub Pesquisar_NFCe()
        Pesquisar_NFe()
    End Sub

End Class
