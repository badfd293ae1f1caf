Imports System.Text

''' <summary>
''' Regras das máscaras dos campos de texto (Mascara de JaltaRioTextBox, JaltaRioMaskedTextBox e
''' JaltaRioTextBoxMascarado). Uma máscara posicional marca cada posição a preencher com I, 9, 0 ou #
''' (algarismo), A ou L (letra) ou ? e &amp; (qualquer caractere); o resto é literal ("III.III.III-II",
''' "99.999.999/9999-99"). As máscaras por nome (Inteiro, Decimais, N2, Caixa_Alta, Apenas_Maiusculo,
''' Aceita_Numeros, Livre ...) só dizem o que se aceita. Não dependem de WPF.
''' </summary>
Public Class Regras_Mascara

    Private Shared ReadOnly Nomes As String() = {"livre", "nenhum", "nenhuma", "inteiro", "decimais", "caixa_alta", "apenas_maiusculo",
        "aceita_numeros", "texto_grande_ilimitado", "currencywithoutsymbol", "currency", "numerico", "numero"}

    Private Shared Function Posicao(c As Char) As Boolean
        Return "I90#AL?&".IndexOf(c) >= 0
    End Function

    Private Shared Function Aceita(Marca As Char, c As Char) As Boolean
        Select Case Marca
            Case "I"c, "9"c, "0"c, "#"c : Return Char.IsDigit(c)
            Case "A"c, "L"c : Return Char.IsLetter(c)
            Case Else : Return Not Char.IsWhiteSpace(c)
        End Select
    End Function

    ''' <summary>Diz se a máscara marca posições (e não é um nome de regra como "N2" ou "Inteiro").</summary>
    Public Shared Function Eh_Posicional(Mascara As String) As Boolean
        If String.IsNullOrEmpty(Mascara) Then Return False
        If Mascara.Contains(":") OrElse Mascara.Contains(",") Then Return False
        If Nomes.Contains(Mascara.ToLowerInvariant()) Then Return False
        If System.Text.RegularExpressions.Regex.IsMatch(Mascara, "^[NnCcPpFf]\d{0,2}$") Then Return False
        For Each c As Char In Mascara
            If Posicao(c) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Tira do texto os literais da máscara, deixando só o que foi digitado.</summary>
    Public Shared Function Remover(Mascara As String, Texto As String) As String
        If Texto Is Nothing Then Return ""
        If Not Eh_Posicional(Mascara) Then Return Texto
        Dim Literais As New HashSet(Of Char)
        For Each c As Char In Mascara
            If Not Posicao(c) Then Literais.Add(c)
        Next
        Dim Resultado As New StringBuilder
        For Each c As Char In Texto
            If Not Literais.Contains(c) AndAlso Not Char.IsWhiteSpace(c) Then Resultado.Append(c)
        Next
        Return Resultado.ToString()
    End Function

    ''' <summary>
    ''' Põe o texto na máscara: cada caractere digitado vai para a próxima posição que o aceita, e os
    ''' literais entram entre eles; para no fim do que foi digitado.
    ''' </summary>
    Public Shared Function Aplicar(Mascara As String, Texto As String) As String
        If Texto Is Nothing Then Return ""
        If Not Eh_Posicional(Mascara) Then Return Texto
        Dim Digitado As String = Remover(Mascara, Texto)
        Dim Resultado As New StringBuilder
        Dim i As Integer = 0
        For Each Marca As Char In Mascara
            If i >= Digitado.Length Then Exit For
            If Posicao(Marca) Then
                While i < Digitado.Length AndAlso Not Aceita(Marca, Digitado(i))
                    i += 1
                End While
                If i >= Digitado.Length Then Exit For
                Resultado.Append(Digitado(i))
                i += 1
            Else
                Resultado.Append(Marca)
            End If
        Next
        Return Resultado.ToString()
    End Function

    ''' <summary>Diz se todas as posições da máscara estão preenchidas.</summary>
    Public Shared Function Completa(Mascara As String, Texto As String) As Boolean
        If Not Eh_Posicional(Mascara) Then Return True
        Dim Posicoes As Integer = Mascara.Count(Function(c) Posicao(c))
        Return Remover(Mascara, Aplicar(Mascara, Texto)).Length = Posicoes
    End Function

    ''' <summary>
    ''' Diz se um caractere pode ser digitado num campo com a máscara por nome: Inteiro só algarismos,
    ''' Decimais/N2 algarismos, sinal e separadores, Caixa_Alta/Apenas_Maiusculo qualquer (o campo passa
    ''' a maiúsculas), posicionais o que a próxima posição aceita.
    ''' </summary>
    Public Shared Function Caractere_Aceito(Mascara As String, Texto_Atual As String, c As Char) As Boolean
        If String.IsNullOrEmpty(Mascara) Then Return True
        If Eh_Posicional(Mascara) Then
            Dim Digitado As String = Remover(Mascara, Texto_Atual)
            Dim n As Integer = 0
            For Each Marca As Char In Mascara
                If Posicao(Marca) Then
                    If n = Digitado.Length Then Return Aceita(Marca, c)
                    n += 1
                End If
            Next
            Return False
        End If
        Dim Regras As String() = Mascara.ToLowerInvariant().Split(","c)
        If Regras.Contains("inteiro") Then Return Char.IsDigit(c)
        If Regras.Contains("decimais") OrElse Regras.Contains("currencywithoutsymbol") OrElse Regras.Contains("numerico") OrElse
           System.Text.RegularExpressions.Regex.IsMatch(Mascara, "^[Nn]\d{0,2}$") Then
            Return Char.IsDigit(c) OrElse c = "-"c OrElse c = ","c OrElse c = "."c
        End If
        Return True
    End Function

    ''' <summary>Diz se a máscara pede o texto em maiúsculas.</summary>
    Public Shared Function Maiusculas(Mascara As String) As Boolean
        If String.IsNullOrEmpty(Mascara) Then Return False
        Dim Regras As String() = Mascara.ToLowerInvariant().Split(","c)
        Return Regras.Contains("caixa_alta") OrElse Regras.Contains("apenas_maiusculo")
    End Function

End Class
