''' <summary>
''' The data of a fiscal printer read from its configuration file (.FR9): lines "Chave=Valor" with the printer's state
''' (UF), maker, model, serial number and additional MF.
''' </summary>
Public Class Dados_Resposta_ECF

    Public Property Estado As String = ""
    Public Property Marca As String = ""
    Public Property Modelo As String = ""
    Public Property Numero_Serie As String = ""
    Public Property MF_Adicional As String = ""

    ''' <summary>The lines of the file.</summary>
    Public Function Linhas() As String()
        Return {"Estado=" & Estado, "Marca=" & Marca, "Modelo=" & Modelo, "Numero_Serie=" & Numero_Serie, "MF_Adicional=" & MF_Adicional}
    End Function

    ''' <summary>Reads the lines of the file; the serial number is required.</summary>
    Public Shared Function Ler(Linhas As IEnumerable(Of String)) As Dados_Resposta_ECF
        Dim Valores As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Linha In Linhas
            Dim Posicao As Integer = Linha.IndexOf("="c)
            If Posicao > 0 Then Valores(Linha.Substring(0, Posicao).Trim()) = Linha.Substring(Posicao + 1).Trim()
        Next
        Dim Valor = Function(Chave As String) If(Valores.ContainsKey(Chave), Valores(Chave), "")
        Dim Dados As New Dados_Resposta_ECF With {.Estado = Valor("Estado").ToUpperInvariant(), .Marca = Valor("Marca"), .Modelo = Valor("Modelo"),
                                                 .Numero_Serie = Valor("Numero_Serie"), .MF_Adicional = Valor("MF_Adicional")}
        If Dados.Numero_Serie = "" Then Throw New ImpressoraFiscalException("O arquivo não traz o número de série da impressora fiscal.")
        Return Dados
    End Function

End Class
