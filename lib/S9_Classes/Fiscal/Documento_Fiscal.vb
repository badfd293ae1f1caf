Imports S9_Classe_Dados

''' <summary>
''' A fiscal document of a movement as the screens check it (its authorisation protocol), taken from the movement's
''' document row (Movimento_Documentos_Fiscais, as Resumo_Documento gives it).
''' </summary>
Public Class Documento_Fiscal

    Public Property Protocolo_Autorizacao As String = ""

    Public Shared Widening Operator CType(Documento As Movimento_Documentos_Fiscais) As Documento_Fiscal
        If Documento Is Nothing Then Return Nothing
        Return New Documento_Fiscal With {.Protocolo_Autorizacao = If(Documento.Protocolo_Autorizacao, "")}
    End Operator

End Class
