Imports System.Globalization

''' <summary>
''' The number being typed on the calculator (UC_Calculadora), kept as the text typed until an operator, so a zero typed
''' after the decimal point stays ("1.0", then "1.05"). An empty text is nothing typed since the value was last
''' given: the typing then goes on from that value, as the calculator's digits did.
''' </summary>
Public Class Calculadora_Digitacao

    ''' <summary>The text the next key adds to: the one typed, else the value's own (nothing for 0).</summary>
    Public Shared Function Texto_Atual(Texto As String, Valor As Double) As String
        If Not String.IsNullOrEmpty(Texto) Then Return Texto
        If Valor = 0 Then Return ""
        Return Valor.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The text after a digit.</summary>
    Public Shared Function Digito(Texto As String, Valor As Double, Numero As Integer) As String
        Return Texto_Atual(Texto, Valor) & CStr(Numero)
    End Function

    ''' <summary>The text after the decimal point ("0." when nothing was typed; unchanged when it has one).</summary>
    Public Shared Function Ponto(Texto As String, Valor As Double) As String
        Dim Atual = Texto_Atual(Texto, Valor)
        If Atual.Contains(".") Then Return Atual
        If Atual = "" OrElse Atual = "-" Then Atual &= "0"
        Return Atual & "."
    End Function

    ''' <summary>The value of the text typed (0 for nothing).</summary>
    Public Shared Function Valor(Texto As String) As Double
        If String.IsNullOrEmpty(Texto) OrElse Texto = "-" Then Return 0
        Return Double.Parse(Texto, CultureInfo.InvariantCulture)
    End Function

End Class
