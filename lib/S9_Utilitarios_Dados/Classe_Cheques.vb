''' <summary>
''' Reads the CMC-7 line printed at the foot of a cheque (30 digits, or 34 characters with the
''' separators &lt; &gt; :): bank, branch, clearing house, cheque number, account, each group checked
''' by its digit (modulo 10). Chave_Unica is the 30 digits, as the cheques are stored and searched.
''' </summary>
Public Class Classe_Cheques

    Public Property Chave_Unica As String = ""
    Public Property Banco As String = ""
    Public Property Agencia As String = ""
    Public Property Compensacao As String = ""
    Public Property Numero_Cheque As String = ""
    Public Property Conta As String = ""

    ''' <summary>True when the line is a valid CMC-7; the fields are then filled.</summary>
    Public Function Ler_Codigo_Barras(Codigo As String) As Boolean
        Dim Digitos = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Codigo)
        If Digitos.Length <> 30 Then Return False

        ' Groups: bank(3) branch(4) | check of 9-18 (1) | clearing(3) number(6) type(1) |
        ' check of 1-7 (1) | account(10) | check of 20-29 (1).
        If Digito_Modulo_10(Digitos.Substring(0, 7)) <> Digitos(18) Then Return False
        If Digito_Modulo_10(Digitos.Substring(8, 10)) <> Digitos(7) Then Return False
        If Digito_Modulo_10(Digitos.Substring(19, 10)) <> Digitos(29) Then Return False

        Chave_Unica = Digitos
        Banco = Digitos.Substring(0, 3)
        Agencia = Digitos.Substring(3, 4)
        Compensacao = Digitos.Substring(8, 3)
        Numero_Cheque = Digitos.Substring(11, 6)
        Conta = Digitos.Substring(19, 10)
        Return True
    End Function

    ''' <summary>
    ''' The modulo 10 check digit: from the right, digits weighted 2, 1, 2 ..., the digits of each
    ''' product summed; the digit completes the sum to a multiple of 10.
    ''' </summary>
    Private Shared Function Digito_Modulo_10(Numero As String) As Char
        Dim Soma = 0
        Dim Peso = 2
        For i = Numero.Length - 1 To 0 Step -1
            Dim Produto = (AscW(Numero(i)) - AscW("0"c)) * Peso
            Soma += Produto \ 10 + Produto Mod 10
            Peso = If(Peso = 2, 1, 2)
        Next
        Return ChrW(AscW("0"c) + (10 - Soma Mod 10) Mod 10)
    End Function

End Class
