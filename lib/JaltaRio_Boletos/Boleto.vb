''' <summary>
''' One bank slip: beneficiary, payer and title data, and the barcode (44 digits) and typeable line
''' that Calcular_Codigo_de_Barras works out from them by the interbank slip layout (bank, currency 9,
''' check digit, due factor, value and the bank's free field).
''' </summary>
Public Class Boleto

    ''' <summary>The base date of the due factor; from factor 9999 the count starts again at 1000.</summary>
    Private Shared ReadOnly Data_Base_Fator As New Date(1997, 10, 7)

    Public Property Banco As Bancos
    Public Property Beneficiario_Info As New Beneficiario_Info
    Public Property Boleto_Info As New Boleto_Info
    Public Property Pagador_Info As New Pagador_Info

    ''' <summary>Our number with its check digit, as printed.</summary>
    Public Property Nosso_Numero_Completo As String = ""
    Public Property Codigo_Barras As String = ""
    Public Property Linha_Digitavel As String = ""

    ''' <summary>
    ''' Works out our number's check digit, the barcode and the typeable line from the current values;
    ''' call it after every field is filled.
    ''' </summary>
    Public Sub Calcular_Codigo_de_Barras()
        Dim Campo_Livre As String
        Select Case Banco
            Case Bancos.Santander
                ' 9, beneficiary code (7), our number (12) with its digit, IOF (0 but for insurers), wallet (3).
                Dim Nosso_Numero = Digitos(Boleto_Info.Nosso_Numero, 12)
                Nosso_Numero_Completo = Nosso_Numero & Digito_Modulo11_Santander(Nosso_Numero)
                Campo_Livre = "9" & Digitos(Beneficiario_Info.Codigo, 7) & Nosso_Numero_Completo & "0" & Digitos(Beneficiario_Info.Carteira, 3)
            Case Else
                Throw New NotSupportedException("Banco não suportado para emissão de boletos: " & Banco.ToString())
        End Select

        Dim Banco_Moeda = CInt(Banco).ToString("000") & "9"
        Dim Fator_Valor = Fator_Vencimento(Boleto_Info.Data_Vencimento).ToString("0000") &
                          Math.Round(Boleto_Info.Valor_Documento * 100D).ToString("0000000000")
        Dim Sem_Digito = Banco_Moeda & Fator_Valor & Campo_Livre
        Dim Digito_Geral = Digito_Codigo_Barras(Sem_Digito)
        Codigo_Barras = Banco_Moeda & Digito_Geral & Fator_Valor & Campo_Livre

        Dim Campo1 = Banco_Moeda & Campo_Livre.Substring(0, 5)
        Campo1 &= Digito_Modulo10(Campo1)
        Dim Campo2 = Campo_Livre.Substring(5, 10)
        Campo2 &= Digito_Modulo10(Campo2)
        Dim Campo3 = Campo_Livre.Substring(15, 10)
        Campo3 &= Digito_Modulo10(Campo3)
        Linha_Digitavel = Campo1.Substring(0, 5) & "." & Campo1.Substring(5) & " " &
                          Campo2.Substring(0, 5) & "." & Campo2.Substring(5) & " " &
                          Campo3.Substring(0, 5) & "." & Campo3.Substring(5) & " " &
                          Digito_Geral & " " & Fator_Valor
    End Sub

    ''' <summary>Days from 07/10/1997 to the due date; past 9999 the factor goes on from 1000.</summary>
    Public Shared Function Fator_Vencimento(Vencimento As Date) As Integer
        Dim Dias = CInt((Vencimento.Date - Data_Base_Fator).TotalDays)
        If Dias < 1000 Then Return Dias
        Return ((Dias - 1000) Mod 9000) + 1000
    End Function

    ''' <summary>The digits of a code, zeros on the left up to the size.</summary>
    Private Shared Function Digitos(Valor As String, Tamanho As Integer) As String
        Dim Somente = New String(If(Valor, "").Where(Function(C) Char.IsDigit(C)).ToArray())
        If Somente.Length > Tamanho Then Throw New ArgumentException("Código maior que " & Tamanho & " dígitos: " & Valor)
        Return Somente.PadLeft(Tamanho, "0"c)
    End Function

    ''' <summary>Weights 2 to 9 from the right, the rest of the division by 11.</summary>
    Private Shared Function Resto_Modulo11(Numero As String) As Integer
        Dim Soma = 0, Peso = 2
        For I = Numero.Length - 1 To 0 Step -1
            Soma += (AscW(Numero(I)) - AscW("0"c)) * Peso
            Peso = If(Peso = 9, 2, Peso + 1)
        Next
        Return Soma Mod 11
    End Function

    ''' <summary>The barcode's check digit: 11 less the rest, 1 where that gives 0, 10 or 11.</summary>
    Private Shared Function Digito_Codigo_Barras(Numero As String) As String
        Dim Digito = 11 - Resto_Modulo11(Numero)
        If Digito = 0 OrElse Digito > 9 Then Digito = 1
        Return Digito.ToString()
    End Function

    ''' <summary>Santander's digit of our number: rest 0 or 1 gives 0, rest 10 gives 1, else 11 less the rest.</summary>
    Private Shared Function Digito_Modulo11_Santander(Numero As String) As String
        Dim Resto = Resto_Modulo11(Numero)
        If Resto <= 1 Then Return "0"
        If Resto = 10 Then Return "1"
        Return (11 - Resto).ToString()
    End Function

    ''' <summary>A field's digit in the typeable line: weights 2 and 1 from the right, products' digits added.</summary>
    Private Shared Function Digito_Modulo10(Numero As String) As String
        Dim Soma = 0, Peso = 2
        For I = Numero.Length - 1 To 0 Step -1
            Dim Produto = (AscW(Numero(I)) - AscW("0"c)) * Peso
            Soma += Produto \ 10 + Produto Mod 10
            Peso = If(Peso = 2, 1, 2)
        Next
        Return ((10 - Soma Mod 10) Mod 10).ToString()
    End Function

End Class
