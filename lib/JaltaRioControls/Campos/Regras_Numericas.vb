Imports System.Globalization

''' <summary>
''' Regras dos campos numéricos (JaltaRioTextBoxNumerico, JaltaRioTextBlockNumerico): ler o texto
''' digitado, formatar o valor com as casas decimais do campo e aceitar ou recusar o que se digita.
''' Não dependem de WPF.
''' </summary>
Public Class Regras_Numericas

    ''' <summary>Lê o texto do campo como número; texto vazio ou inválido vale zero.</summary>
    Public Shared Function Converter(Texto As String, Optional Cultura As CultureInfo = Nothing) As Decimal
        Dim Valor As Decimal
        If Tentar_Converter(Texto, Valor, Cultura) Then Return Valor
        Return 0D
    End Function

    ''' <summary>Lê o texto como número, aceitando separador de milhar, símbolo de moeda, % e espaços.</summary>
    Public Shared Function Tentar_Converter(Texto As String, ByRef Valor As Decimal, Optional Cultura As CultureInfo = Nothing) As Boolean
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        Valor = 0D
        If Texto Is Nothing Then Return False
        Dim Limpo As String = Texto.Replace(Cultura.NumberFormat.CurrencySymbol, "").Replace("%", "").Replace(" ", "").Replace(ChrW(160), "").Trim()
        If Limpo = "" OrElse Limpo = "-" OrElse Limpo = Cultura.NumberFormat.NumberDecimalSeparator Then Return False
        Return Decimal.TryParse(Limpo, NumberStyles.Number, Cultura, Valor)
    End Function

    ''' <summary>Arredonda o valor às casas decimais do campo (meio para cima, como no caixa).</summary>
    Public Shared Function Arredondar(Valor As Decimal, Decimais As Integer) As Decimal
        If Decimais < 0 Then Return Valor
        Return Math.Round(Valor, Math.Min(Decimais, 28), MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>Texto do valor com separador de milhar e as casas decimais pedidas.</summary>
    Public Shared Function Formatar(Valor As Decimal, Decimais As Integer, Optional Cultura As CultureInfo = Nothing) As String
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        If Decimais < 0 Then Decimais = 0
        Return Arredondar(Valor, Decimais).ToString("N" & Decimais, Cultura)
    End Function

    ''' <summary>
    ''' O texto do valor num campo cujo texto a tela liga a um membro do tipo Tipo_Membro (Nothing: não ligado): para um
    ''' número inteiro (Integer, Integer? ...), sem casas decimais nem separador de milhar, como o WPF o converte para esse
    ''' membro, e vazio se Texto estava vazio e o membro aceita Nothing; para outro, com as casas decimais do campo.
    ''' </summary>
    Public Shared Function Formatar_Para_Membro(Valor As Decimal, Decimais As Integer, Texto As String, Tipo_Membro As Type, Optional Cultura As CultureInfo = Nothing) As String
        Dim Tipo As Type = If(Tipo_Membro Is Nothing, Nothing, If(Nullable.GetUnderlyingType(Tipo_Membro), Tipo_Membro))
        Dim Codigo As TypeCode = If(Tipo Is Nothing OrElse Tipo.IsEnum, TypeCode.Empty, Type.GetTypeCode(Tipo))
        If Codigo < TypeCode.SByte OrElse Codigo > TypeCode.UInt64 Then Return Formatar(Valor, Decimais, Cultura)
        If String.IsNullOrWhiteSpace(Texto) AndAlso Tipo IsNot Tipo_Membro Then Return ""
        Return Formatar(Arredondar(Valor, 0), "F0", 0, Cultura)
    End Function

    ''' <summary>
    ''' Formata com um formato .NET dado pela tela (StringFormat/FormatString: "N2", "C", "#,0" ...);
    ''' sem formato, usa as casas decimais.
    ''' </summary>
    Public Shared Function Formatar(Valor As Decimal, Formato As String, Decimais As Integer, Optional Cultura As CultureInfo = Nothing) As String
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        If String.IsNullOrEmpty(Formato) Then Return Formatar(Valor, Decimais, Cultura)
        If Formato.Contains("{") Then Return String.Format(Cultura, Formato, Valor)
        Return Valor.ToString(Formato, Cultura)
    End Function

    ''' <summary>
    ''' O número Valor no tipo do número Modelo que a tela deu ao campo (uma quantidade digitada num campo ligado a
    ''' um Integer volta Integer), pois o WPF não converte um Decimal para o número da tela; outro valor, ou um
    ''' número que não cabe nesse tipo, volta como veio.
    ''' </summary>
    Public Shared Function No_Tipo_De(Valor As Object, Modelo As Object) As Object
        If Not TypeOf Valor Is Decimal OrElse Modelo Is Nothing OrElse Modelo.GetType().IsEnum Then Return Valor
        Dim Codigo = Type.GetTypeCode(Modelo.GetType())
        If Codigo < TypeCode.SByte OrElse Codigo > TypeCode.Double Then Return Valor
        Try
            Return Convert.ChangeType(Valor, Codigo, CultureInfo.InvariantCulture)
        Catch ex As OverflowException
            Return Valor
        End Try
    End Function

    ''' <summary>
    ''' Diz se o texto que ficaria no campo depois de uma tecla ainda é um número válido enquanto se
    ''' digita: sinal só no início e se aceito, um só separador decimal e só se há casas decimais, não
    ''' mais casas decimais que as do campo nem mais casas inteiras que as permitidas (0 = sem limite).
    ''' </summary>
    Public Shared Function Digitacao_Valida(Texto As String, Decimais As Integer, Aceita_Negativo As Boolean, Optional Casas_Inteiras As Integer = 0, Optional Cultura As CultureInfo = Nothing) As Boolean
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        If String.IsNullOrEmpty(Texto) Then Return True
        Dim Separador As String = Cultura.NumberFormat.NumberDecimalSeparator
        Dim Milhar As String = Cultura.NumberFormat.NumberGroupSeparator
        Dim Corpo As String = Texto
        If Corpo.StartsWith("-") Then
            If Not Aceita_Negativo Then Return False
            Corpo = Corpo.Substring(1)
        End If
        Dim Partes() As String = Corpo.Split(New String() {Separador}, StringSplitOptions.None)
        If Partes.Length > 2 Then Return False
        If Partes.Length = 2 AndAlso Decimais <= 0 Then Return False
        Dim Inteira As String = Partes(0).Replace(Milhar, "")
        For Each c As Char In Inteira
            If Not Char.IsDigit(c) Then Return False
        Next
        If Casas_Inteiras > 0 AndAlso Inteira.TrimStart("0"c).Length > Casas_Inteiras Then Return False
        If Partes.Length = 2 Then
            If Partes(1).Length > Decimais Then Return False
            For Each c As Char In Partes(1)
                If Not Char.IsDigit(c) Then Return False
            Next
        End If
        Return True
    End Function

End Class
