''' <summary>
''' Layout of the printed receipt of a card transaction (TEF): the lines of the receipt the card
''' system returned, as they are.
''' </summary>
Public Class Relatorio_TEF
    Inherits Modelo_Relatorio

    ''' <summary>Comprovante: the receipt's text, or its lines (any list of texts).</summary>
    Public Sub New(Comprovante As Object)
        MyBase.New("Comprovante")
        ' The receipt, one row per line.
        If TypeOf Comprovante Is String Then
            DataSource = CStr(Comprovante).Replace(vbCrLf, vbLf).Split(ChrW(10)).Select(Function(L) New Linha_Comprovante With {.Texto = L}).ToList()
        ElseIf TypeOf Comprovante Is IEnumerable Then
            DataSource = DirectCast(Comprovante, IEnumerable).Cast(Of Object).Select(Function(L) New Linha_Comprovante With {.Texto = Convert.ToString(L)}).ToList()
        Else
            DataSource = New List(Of Linha_Comprovante)
        End If
    End Sub

    Public ReadOnly Property Texto As New Campo_Relatorio("", "", "Texto")

    ''' <summary>A line of the receipt.</summary>
    Public Class Linha_Comprovante
        Public Property Texto As String
    End Class

End Class
