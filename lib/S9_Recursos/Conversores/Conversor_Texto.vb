Imports System.Globalization

''' <summary>
''' Mostra valores como texto no formato brasileiro: Formato (ex.: "C2", "dd/MM/yyyy") ou, sem formato, números
''' com duas casas e datas dd/MM/yyyy. Com vários valores (MultiBinding) junta os preenchidos com Separador,
''' ou devolve só o primeiro preenchido quando Primeiro_Valido.
''' </summary>
Public Class Conversor_Texto
    Implements IValueConverter, IMultiValueConverter

    Private Shared ReadOnly Brasil As CultureInfo = CultureInfo.GetCultureInfo("pt-BR")

    Public Property Formato As String

    Public Property Separador As String = " "

    Public Property Primeiro_Valido As Boolean

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return Texto(value, Formato)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim Digitado = TryCast(value, String)
        If Digitado Is Nothing Then Return value
        Dim Tipo = If(Nullable.GetUnderlyingType(targetType), targetType)
        If String.IsNullOrWhiteSpace(Digitado) Then Return If(Tipo Is GetType(String), "", Nothing)
        Dim Limpo = Digitado.Replace(Brasil.NumberFormat.CurrencySymbol, "").Trim()
        If Tipo Is GetType(Decimal) Then Return Decimal.Parse(Limpo, NumberStyles.Any, Brasil)
        If Tipo Is GetType(Double) Then Return Double.Parse(Limpo, NumberStyles.Any, Brasil)
        If Tipo Is GetType(Integer) Then Return Integer.Parse(Limpo, NumberStyles.Any, Brasil)
        If Tipo Is GetType(Date) Then Return Date.Parse(Digitado, Brasil)
        Return Digitado
    End Function

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim Textos = (From V In If(values, New Object() {}) Let T = Texto(V, Formato) Where Not String.IsNullOrWhiteSpace(T) Select T).ToList()
        If Primeiro_Valido Then Return If(Textos.FirstOrDefault(), "")
        Return String.Join(Separador, Textos)
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Return Nothing
    End Function

    ''' <summary>O valor como texto; Nothing, DBNull e DependencyProperty.UnsetValue viram texto vazio.</summary>
    Public Shared Function Texto(Valor As Object, Formato As String) As String
        If Valor Is Nothing OrElse Valor Is DBNull.Value OrElse Valor Is DependencyProperty.UnsetValue Then Return ""
        If TypeOf Valor Is IFormattable Then
            If Not String.IsNullOrEmpty(Formato) Then Return DirectCast(Valor, IFormattable).ToString(Formato, Brasil)
            If TypeOf Valor Is Date Then Return CDate(Valor).ToString("dd/MM/yyyy", Brasil)
            If TypeOf Valor Is Decimal OrElse TypeOf Valor Is Double OrElse TypeOf Valor Is Single Then Return DirectCast(Valor, IFormattable).ToString("N2", Brasil)
            If TypeOf Valor Is [Enum] Then Return Valor.ToString().Replace("_", " ")
        End If
        Return Valor.ToString()
    End Function

End Class
