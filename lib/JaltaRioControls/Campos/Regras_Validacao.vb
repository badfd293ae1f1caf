''' <summary>
''' Mensagens que os campos mostram quando falta um valor obrigatório ou o valor está errado.
''' Não dependem de WPF.
''' </summary>
Public Class Regras_Validacao

    ''' <summary>Mensagem de campo obrigatório em branco, com o título do campo quando ele o tem.</summary>
    Public Shared Function Mensagem_Campo_Obrigatorio(Titulo As String) As String
        Dim Nome As String = Limpar_Titulo(Titulo)
        If Nome = "" Then Return "Preenchimento obrigatório."
        Return "O campo " & Nome & " é de preenchimento obrigatório."
    End Function

    ''' <summary>Mensagem de valor incompleto para a máscara do campo.</summary>
    Public Shared Function Mensagem_Incompleto(Titulo As String, Mascara As String) As String
        Dim Nome As String = Limpar_Titulo(Titulo)
        Return If(Nome = "", "O valor", "O campo " & Nome) & " deve seguir o formato " & Mascara & "."
    End Function

    ''' <summary>Mensagem de valor fora dos limites do campo numérico.</summary>
    Public Shared Function Mensagem_Fora_Limites(Titulo As String, Minimo As Decimal?, Maximo As Decimal?, Decimais As Integer) As String
        Dim Nome As String = Limpar_Titulo(Titulo)
        Dim Inicio As String = If(Nome = "", "O valor", "O campo " & Nome)
        If Minimo.HasValue AndAlso Maximo.HasValue Then
            Return Inicio & " deve estar entre " & Regras_Numericas.Formatar(Minimo.Value, Decimais) & " e " & Regras_Numericas.Formatar(Maximo.Value, Decimais) & "."
        ElseIf Maximo.HasValue Then
            Return Inicio & " deve ser no máximo " & Regras_Numericas.Formatar(Maximo.Value, Decimais) & "."
        ElseIf Minimo.HasValue Then
            Return Inicio & " deve ser no mínimo " & Regras_Numericas.Formatar(Minimo.Value, Decimais) & "."
        End If
        Return ""
    End Function

    ''' <summary>Diz se um valor está fora dos limites (um limite em branco não limita).</summary>
    Public Shared Function Fora_Limites(Valor As Decimal, Minimo As Decimal?, Maximo As Decimal?) As Boolean
        Return (Minimo.HasValue AndAlso Valor < Minimo.Value) OrElse (Maximo.HasValue AndAlso Valor > Maximo.Value)
    End Function

    ''' <summary>Título sem os dois pontos e espaços que os rótulos trazem ("Filial:" -> "Filial").</summary>
    Public Shared Function Limpar_Titulo(Titulo As String) As String
        If Titulo Is Nothing Then Return ""
        Return Titulo.Trim().TrimEnd(":"c).Trim()
    End Function

    ''' <summary>
    ''' Lê como sim/não um valor que o XAML das telas escreve de vários jeitos: True, "Sim",
    ''' "Verdadeiro", "S", "Visible", "Show", 1; o resto (e Nothing) é não.
    ''' </summary>
    Public Shared Function Eh_Verdadeiro(Valor As Object) As Boolean
        If Valor Is Nothing Then Return False
        If TypeOf Valor Is Boolean Then Return CBool(Valor)
        Select Case Convert.ToString(Valor, Globalization.CultureInfo.InvariantCulture).Trim().ToLowerInvariant()
            Case "true", "sim", "s", "verdadeiro", "visible", "show", "1" : Return True
            Case Else : Return False
        End Select
    End Function

End Class
