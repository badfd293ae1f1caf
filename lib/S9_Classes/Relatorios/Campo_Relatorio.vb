''' <summary>
''' A field of a report: in the header, a fixed text (Text) or a value (Value) shown with Formato;
''' with DataField, printed for each row with the value of that field of the row. Rotulo is the
''' caption printed before it ("" prints the text alone).
''' </summary>
Public Class Campo_Relatorio

    Public Sub New(Optional Rotulo As String = "", Optional Formato As String = "", Optional DataField As String = "")
        Me.Rotulo = Rotulo
        Me.Formato = Formato
        Me.DataField = DataField
    End Sub

    Public Property Rotulo As String
    Public Property Formato As String
    Public Property Text As String
    Public Property Value As Object
    Public Property DataField As String

    ''' <summary>The value formatted when there is one, else the text ("" when neither is set).</summary>
    Public Function Texto_Impresso() As String
        If Value IsNot Nothing Then Return Modelo_Relatorio.Formatar(Value, Formato)
        Return If(Text, "")
    End Function

End Class
