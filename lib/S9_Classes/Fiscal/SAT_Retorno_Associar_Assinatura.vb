''' <summary>The answer of the SAT device to the association of the software house's signature (code and message).</summary>
Public Class SAT_Retorno_Associar_Assinatura

    Public Property Codigo As String = ""
    Public Property Mensagem As String = ""

    ''' <summary>Reads the device's answer "session|code|message|...".</summary>
    Public Shared Function Ler(Resposta As String) As SAT_Retorno_Associar_Assinatura
        Dim Partes = If(Resposta, "").Split("|"c)
        Return New SAT_Retorno_Associar_Assinatura With {.Codigo = If(Partes.Length > 1, Partes(1), ""), .Mensagem = If(Partes.Length > 2, Partes(2), "")}
    End Function

End Class
