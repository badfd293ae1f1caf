Imports System.Globalization

''' <summary>
''' Regras dos campos de data e hora (JaltaRioDatePicker, JaltaRioTimePicker): ler o que se digita,
''' completando dia, mês ou ano que faltem com os da data de referência, e escrever a data no formato
''' do campo. Não dependem de WPF.
''' </summary>
Public Class Regras_Data

    ''' <summary>
    ''' Lê a data digitada: "dd/MM/yyyy", "dd/MM/yy", "dd/MM" e "dd" (completados com o mês e o ano da
    ''' referência), ou só algarismos (ddMMyyyy, ddMMyy, ddMM, dd). Devolve Nothing se não for data.
    ''' </summary>
    Public Shared Function Converter(Texto As String, Referencia As Date, Optional Cultura As CultureInfo = Nothing) As Date?
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        If String.IsNullOrWhiteSpace(Texto) Then Return Nothing
        Dim Limpo As String = Texto.Trim()
        Dim Partes As New List(Of String)
        If Limpo.All(Function(c) Char.IsDigit(c)) Then
            Select Case Limpo.Length
                Case 1, 2 : Partes.Add(Limpo)
                Case 4 : Partes.AddRange({Limpo.Substring(0, 2), Limpo.Substring(2, 2)})
                Case 6 : Partes.AddRange({Limpo.Substring(0, 2), Limpo.Substring(2, 2), Limpo.Substring(4, 2)})
                Case 8 : Partes.AddRange({Limpo.Substring(0, 2), Limpo.Substring(2, 2), Limpo.Substring(4, 4)})
                Case Else : Return Nothing
            End Select
        Else
            Dim Data_Completa As Date
            If Limpo.Contains(" ") AndAlso Date.TryParse(Limpo, Cultura, DateTimeStyles.None, Data_Completa) Then Return Data_Completa
            Partes.AddRange(Limpo.Split(New Char() {"/"c, "-"c, "."c}, StringSplitOptions.RemoveEmptyEntries))
            If Partes.Count = 0 OrElse Partes.Count > 3 OrElse Partes.Any(Function(p) Not p.All(Function(c) Char.IsDigit(c))) Then Return Nothing
        End If
        Dim Dia As Integer = CInt(Partes(0))
        Dim Mes As Integer = If(Partes.Count > 1, CInt(Partes(1)), Referencia.Month)
        Dim Ano As Integer = Referencia.Year
        If Partes.Count > 2 Then
            Ano = CInt(Partes(2))
            If Partes(2).Length <= 2 Then Ano = Cultura.Calendar.ToFourDigitYear(Ano)
        End If
        If Ano < 1 OrElse Ano > 9999 OrElse Mes < 1 OrElse Mes > 12 OrElse Dia < 1 OrElse Dia > Date.DaysInMonth(Ano, Mes) Then Return Nothing
        Return New Date(Ano, Mes, Dia)
    End Function

    ''' <summary>Texto da data no formato curto (dd/MM/yyyy) ou longo do campo; sem data, texto vazio.</summary>
    Public Shared Function Formatar(Data As Date?, Optional Formato_Longo As Boolean = False, Optional Cultura As CultureInfo = Nothing) As String
        If Cultura Is Nothing Then Cultura = CultureInfo.CurrentCulture
        If Not Data.HasValue Then Return ""
        Return Data.Value.ToString(If(Formato_Longo, Cultura.DateTimeFormat.LongDatePattern, "dd/MM/yyyy"), Cultura)
    End Function

    ''' <summary>Lê uma hora digitada ("hh:mm", "hhmm", "hh"); devolve Nothing se não for hora do dia.</summary>
    Public Shared Function Converter_Hora(Texto As String) As TimeSpan?
        If String.IsNullOrWhiteSpace(Texto) Then Return Nothing
        Dim Partes() As String = Texto.Trim().Split(":"c)
        If Partes.Length = 1 AndAlso Partes(0).Length > 2 Then Partes = {Partes(0).Substring(0, Partes(0).Length - 2), Partes(0).Substring(Partes(0).Length - 2)}
        If Partes.Length > 3 OrElse Partes.Any(Function(p) p = "" OrElse Not p.All(Function(c) Char.IsDigit(c))) Then Return Nothing
        Dim Hora As Integer = CInt(Partes(0))
        Dim Minuto As Integer = If(Partes.Length > 1, CInt(Partes(1)), 0)
        Dim Segundo As Integer = If(Partes.Length > 2, CInt(Partes(2)), 0)
        If Hora > 23 OrElse Minuto > 59 OrElse Segundo > 59 Then Return Nothing
        Return New TimeSpan(Hora, Minuto, Segundo)
    End Function

End Class
