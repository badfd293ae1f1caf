''' <summary>
''' A field printed in the header of a report: a fixed text (Text) or a value (Value) shown with
''' Formato. Rotulo is the caption printed before it ("" prints the text alone).
''' </summary>
Public Class Campo_Relatorio

    Public Sub New(Optional Rotulo As String = "", Optional Formato As String = "")
        Me.Rotulo = Rotulo
        Me.Formato = Formato
    End Sub

    Public Property Rotulo As String
    Public Property Formato As String
    Public Property Text As String
    Public Property Value As Object

    ''' <summary>The value formatted when there is one, else the text ("" when neither is set).</summary>
    Public Function Texto_Impresso() As String
        If Value IsNot Nothing Then Return Modelo_Relatorio.Formatar(Value, Formato)
        Return If(Text, "")
    End Function

End Class
