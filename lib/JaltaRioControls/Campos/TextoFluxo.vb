''' <summary>
''' Um trecho do texto de ajuda escrito dentro de um JaltaRioRichTextBox: o título (Nome), um parágrafo
''' (Tipo "Paragrafo", Negrito opcional; sem Texto, uma linha em branco) ou um item de lista (Tipo
''' "Bullet"; TamanhoBullet "DuploBullet" é um item de segundo nível).
''' </summary>
Public Class TextoFluxo
    Public Property Nome As String
    Public Property Tipo As String = "Paragrafo"
    Public Property Texto As String
    Public Property Negrito As Boolean
    Public Property TamanhoBullet As String = "Bullet"

    ''' <summary>O bloco do documento que mostra este trecho.</summary>
    Public Function Criar_Bloco() As Documents.Block
        If Not String.IsNullOrEmpty(Nome) Then
            Return New Documents.Paragraph(New Documents.Run(Nome)) With {.FontWeight = FontWeights.Bold, .FontSize = 16}
        End If
        If String.Equals(Tipo, "Bullet", StringComparison.OrdinalIgnoreCase) Then
            Dim Item As New Documents.ListItem(New Documents.Paragraph(New Documents.Run(If(Texto, ""))))
            Dim Lista As New Documents.List(Item) With {.MarkerStyle = TextMarkerStyle.Disc}
            If String.Equals(TamanhoBullet, "DuploBullet", StringComparison.OrdinalIgnoreCase) Then
                Lista.MarkerStyle = TextMarkerStyle.Circle
                Lista.Margin = New Thickness(20, 0, 0, 0)
            End If
            Return Lista
        End If
        Dim Paragrafo As New Documents.Paragraph(New Documents.Run(If(Texto, "")))
        If Negrito Then Paragrafo.FontWeight = FontWeights.Bold
        Return Paragrafo
    End Function
End Class
