Imports System.Globalization
Imports System.Net
Imports System.Text
Imports HtmlAgilityPack

' Part of the stand-in for TX Text Control: reads HTML into a WPF document (paragraphs, headings, line breaks, bold,
' italic, underline, fonts and colours, links, lists, tables, pictures) and writes a WPF document back as HTML.
Friend NotInheritable Class Conversor_HTML

    Private Sub New()
    End Sub

#Region "HTML -> document"

    Friend Shared Function Para_Documento(Html As String) As FlowDocument
        Dim Pagina As New HtmlDocument()
        Pagina.LoadHtml(If(Html, ""))
        Dim Documento As New FlowDocument()
        Dim Corpo = If(Pagina.DocumentNode.SelectSingleNode("//body"), Pagina.DocumentNode)
        ' The body's font and colour are the document's.
        Dim Estilo_Corpo As New System.Windows.Documents.Section()
        Aplicar_Estilo(Corpo.GetAttributeValue("style", ""), Estilo_Corpo)
        For Each Propriedade In {TextElement.FontFamilyProperty, TextElement.FontSizeProperty, TextElement.ForegroundProperty}
            If Estilo_Corpo.ReadLocalValue(Propriedade) IsNot DependencyProperty.UnsetValue Then Documento.SetValue(Propriedade, Estilo_Corpo.GetValue(Propriedade))
        Next
        Dim Atual As System.Windows.Documents.Paragraph = Nothing
        Ler_Blocos(Corpo, Documento.Blocks, Atual)
        If Documento.Blocks.Count = 0 Then Documento.Blocks.Add(New System.Windows.Documents.Paragraph())
        Return Documento
    End Function

    Private Shared ReadOnly Blocos_Html As New HashSet(Of String) From {
        "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "blockquote", "pre", "center", "address", "section", "article",
        "header", "footer", "main", "form", "body", "html", "ul", "ol", "table", "hr", "dl", "dt", "dd"}

    Private Shared ReadOnly Ignorados As New HashSet(Of String) From {"head", "style", "script", "title", "meta", "link", "#comment"}

    ''' <summary>Reads the children of a node into blocks; loose inline content goes into the current paragraph.</summary>
    Private Shared Sub Ler_Blocos(No As HtmlNode, Blocos As BlockCollection, ByRef Atual As System.Windows.Documents.Paragraph)
        For Each Filho In No.ChildNodes
            Dim Nome = Filho.Name.ToLowerInvariant()
            If Ignorados.Contains(Nome) Then Continue For
            If Not Blocos_Html.Contains(Nome) Then
                If Atual Is Nothing Then
                    If Filho.NodeType = HtmlNodeType.Text AndAlso String.IsNullOrWhiteSpace(Filho.InnerText) Then Continue For
                    Atual = New System.Windows.Documents.Paragraph()
                    Blocos.Add(Atual)
                End If
                Ler_Inline(Filho, Atual.Inlines, False)
                Continue For
            End If

            Atual = Nothing
            Select Case Nome
                Case "ul", "ol"
                    Dim Lista As New System.Windows.Documents.List With {.MarkerStyle = If(Nome = "ol", TextMarkerStyle.Decimal, TextMarkerStyle.Disc)}
                    For Each Item In Filho.ChildNodes.Where(Function(N) N.Name.ToLowerInvariant() = "li")
                        Dim Elemento As New ListItem()
                        Dim Dentro As System.Windows.Documents.Paragraph = Nothing
                        Ler_Blocos(Item, Elemento.Blocks, Dentro)
                        Lista.ListItems.Add(Elemento)
                    Next
                    Blocos.Add(Lista)
                Case "table"
                    Blocos.Add(Ler_Tabela(Filho))
                Case "hr"
                    Blocos.Add(New System.Windows.Documents.Paragraph() With {.BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(0, 0, 0, 1)})
                Case "div", "body", "html", "section", "article", "header", "footer", "main", "form", "center", "blockquote", "dl", "dd"
                    Dim Secao As New System.Windows.Documents.Section()
                    Aplicar_Estilo_Bloco(Filho, Secao)
                    If Nome = "center" Then Secao.TextAlignment = TextAlignment.Center
                    If Nome = "blockquote" OrElse Nome = "dd" Then Secao.Margin = New Thickness(40, 0, 0, 0)
                    Dim Dentro As System.Windows.Documents.Paragraph = Nothing
                    Ler_Blocos(Filho, Secao.Blocks, Dentro)
                    Blocos.Add(Secao)
                Case Else ' p, headings, pre, address, dt
                    Dim Paragrafo As New System.Windows.Documents.Paragraph()
                    If Nome.Length = 2 AndAlso Nome(0) = "h"c Then
                        Paragrafo.FontWeight = FontWeights.Bold
                        Paragrafo.FontSize = {0, 24, 18, 16, 14, 12, 10}(CInt(Nome.Substring(1)))
                    End If
                    If Nome = "pre" Then Paragrafo.FontFamily = New FontFamily("Courier New")
                    Aplicar_Estilo_Bloco(Filho, Paragrafo)
                    For Each Neto In Filho.ChildNodes
                        Ler_Inline(Neto, Paragrafo.Inlines, Nome = "pre")
                    Next
                    Blocos.Add(Paragrafo)
            End Select
        Next
    End Sub

    Private Shared Function Ler_Tabela(No As HtmlNode) As Table
        Dim Tabela As New Table With {.CellSpacing = 0}
        Dim Borda = No.GetAttributeValue("border", "0") <> "0"
        Dim Grupo As New TableRowGroup()
        For Each Linha_Html In No.Descendants("tr").Where(Function(L) L.Ancestors("table").FirstOrDefault() Is No)
            Dim Linha As New TableRow()
            For Each Celula_Html In Linha_Html.ChildNodes.Where(Function(C) C.Name = "td" OrElse C.Name = "th")
                Dim Celula As New TableCell With {.ColumnSpan = Math.Max(1, Celula_Html.GetAttributeValue("colspan", 1)),
                                                  .Padding = New Thickness(2)}
                If Borda Then
                    Celula.BorderBrush = Brushes.Black
                    Celula.BorderThickness = New Thickness(0.5)
                End If
                If Celula_Html.Name = "th" Then Celula.FontWeight = FontWeights.Bold
                Aplicar_Estilo_Bloco(Celula_Html, Celula)
                Dim Dentro As System.Windows.Documents.Paragraph = Nothing
                Ler_Blocos(Celula_Html, Celula.Blocks, Dentro)
                If Celula.Blocks.Count = 0 Then Celula.Blocks.Add(New System.Windows.Documents.Paragraph())
                Linha.Cells.Add(Celula)
            Next
            Grupo.Rows.Add(Linha)
        Next
        Tabela.RowGroups.Add(Grupo)
        Return Tabela
    End Function

    Private Shared Sub Ler_Inline(No As HtmlNode, Inlines As InlineCollection, Preformatado As Boolean)
        Dim Nome = No.Name.ToLowerInvariant()
        If Ignorados.Contains(Nome) Then Exit Sub
        Select Case Nome
            Case "#text"
                Dim Texto = WebUtility.HtmlDecode(No.InnerText)
                If Not Preformatado Then Texto = Text.RegularExpressions.Regex.Replace(Texto, "\s+", " ")
                If Texto.Length > 0 Then Inlines.Add(New Run(Texto))
                Exit Sub
            Case "br"
                Inlines.Add(New LineBreak())
                Exit Sub
            Case "img"
                Dim Figura = Ler_Imagem(No)
                If Figura IsNot Nothing Then Inlines.Add(New InlineUIContainer(Figura))
                Exit Sub
        End Select

        Dim Trecho As Span
        Select Case Nome
            Case "b", "strong" : Trecho = New Bold()
            Case "i", "em", "cite" : Trecho = New Italic()
            Case "u", "ins" : Trecho = New Underline()
            Case "a"
                Dim Link As New Hyperlink()
                Dim Endereco As Uri = Nothing
                If Uri.TryCreate(No.GetAttributeValue("href", ""), UriKind.Absolute, Endereco) Then Link.NavigateUri = Endereco
                Trecho = Link
            Case Else : Trecho = New Span()
        End Select
        Select Case Nome
            Case "s", "strike", "del" : Trecho.TextDecorations = TextDecorations.Strikethrough
            Case "sub" : Trecho.BaselineAlignment = BaselineAlignment.Subscript
            Case "sup" : Trecho.BaselineAlignment = BaselineAlignment.Superscript
            Case "font"
                Dim Cor = Ler_Cor(No.GetAttributeValue("color", ""))
                If Cor IsNot Nothing Then Trecho.Foreground = Cor
                Dim Face = No.GetAttributeValue("face", "")
                If Face <> "" Then Trecho.FontFamily = New FontFamily(Face)
                Dim Tamanho = No.GetAttributeValue("size", 0)
                If Tamanho >= 1 AndAlso Tamanho <= 7 Then Trecho.FontSize = {0, 10, 13, 16, 18, 24, 32, 48}(Tamanho) * 96 / 72 * 0.75
        End Select
        Aplicar_Estilo(No.GetAttributeValue("style", ""), Trecho)
        For Each Filho In No.ChildNodes
            If Blocos_Html.Contains(Filho.Name.ToLowerInvariant()) Then
                ' A block inside inline text starts a new line.
                Trecho.Inlines.Add(New LineBreak())
                For Each Neto In Filho.ChildNodes
                    Ler_Inline(Neto, Trecho.Inlines, Preformatado)
                Next
            Else
                Ler_Inline(Filho, Trecho.Inlines, Preformatado)
            End If
        Next
        Inlines.Add(Trecho)
    End Sub

    Private Shared Function Ler_Imagem(No As HtmlNode) As System.Windows.Controls.Image
        Dim Origem = No.GetAttributeValue("src", "")
        Try
            Dim Bitmap As New Imaging.BitmapImage()
            Bitmap.BeginInit()
            Bitmap.CacheOption = Imaging.BitmapCacheOption.OnLoad
            If Origem.StartsWith("data:", StringComparison.OrdinalIgnoreCase) Then
                Bitmap.StreamSource = New IO.MemoryStream(Convert.FromBase64String(Origem.Substring(Origem.IndexOf(","c) + 1)))
            Else
                Bitmap.UriSource = New Uri(Origem, UriKind.Absolute)
            End If
            Bitmap.EndInit()
            Dim Figura As New System.Windows.Controls.Image With {.Source = Bitmap, .Stretch = Stretch.Uniform}
            Dim Largura = No.GetAttributeValue("width", 0)
            Dim Altura = No.GetAttributeValue("height", 0)
            If Largura > 0 Then Figura.Width = Largura
            If Altura > 0 Then Figura.Height = Altura
            Return Figura
        Catch ex As Exception When TypeOf ex Is UriFormatException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is NotSupportedException OrElse TypeOf ex Is Net.WebException
            ' A picture that cannot be read is left out, as a browser shows nothing for it.
            Return Nothing
        End Try
    End Function

    Private Shared Sub Aplicar_Estilo_Bloco(No As HtmlNode, Elemento As Block)
        Dim Alinhamento = No.GetAttributeValue("align", "").ToLowerInvariant()
        If Alinhamento <> "" Then Elemento.TextAlignment = Ler_Alinhamento(Alinhamento, Elemento.TextAlignment)
        Aplicar_Estilo(No.GetAttributeValue("style", ""), Elemento)
    End Sub

    Private Shared Sub Aplicar_Estilo_Bloco(No As HtmlNode, Elemento As TableCell)
        Dim Alinhamento = No.GetAttributeValue("align", "").ToLowerInvariant()
        If Alinhamento <> "" Then Elemento.TextAlignment = Ler_Alinhamento(Alinhamento, Elemento.TextAlignment)
        Aplicar_Estilo(No.GetAttributeValue("style", ""), Elemento)
    End Sub

    Private Shared Function Ler_Alinhamento(Valor As String, Atual As TextAlignment) As TextAlignment
        Select Case Valor.Trim()
            Case "center" : Return TextAlignment.Center
            Case "right" : Return TextAlignment.Right
            Case "justify" : Return TextAlignment.Justify
            Case "left" : Return TextAlignment.Left
            Case Else : Return Atual
        End Select
    End Function

    ''' <summary>The CSS properties of a style attribute that a WPF text element has.</summary>
    Private Shared Sub Aplicar_Estilo(Estilo As String, Elemento As TextElement)
        For Each Declaracao In WebUtility.HtmlDecode(Estilo).Split(";"c)
            Dim Partes = Declaracao.Split(New Char() {":"c}, 2)
            If Partes.Length < 2 Then Continue For
            Dim Valor = Partes(1).Trim()
            Select Case Partes(0).Trim().ToLowerInvariant()
                Case "font-weight"
                    Elemento.FontWeight = If(Valor = "bold" OrElse Valor = "bolder" OrElse Val(Valor) >= 600, FontWeights.Bold, FontWeights.Normal)
                Case "font-style"
                    Elemento.FontStyle = If(Valor = "italic" OrElse Valor = "oblique", FontStyles.Italic, FontStyles.Normal)
                Case "text-decoration", "text-decoration-line"
                    If TypeOf Elemento Is Inline Then
                        DirectCast(Elemento, Inline).TextDecorations = If(Valor.Contains("underline"), TextDecorations.Underline,
                                                                         If(Valor.Contains("line-through"), TextDecorations.Strikethrough, Nothing))
                    End If
                Case "color"
                    Dim Cor = Ler_Cor(Valor)
                    If Cor IsNot Nothing Then Elemento.Foreground = Cor
                Case "background-color", "background"
                    Dim Cor = Ler_Cor(Valor)
                    If Cor IsNot Nothing Then Elemento.Background = Cor
                Case "font-size"
                    Dim Tamanho = Ler_Tamanho(Valor)
                    If Tamanho > 0 Then Elemento.FontSize = Tamanho
                Case "font-family"
                    Elemento.FontFamily = New FontFamily(Valor.Replace("'", "").Replace("""", ""))
                Case "text-align"
                    If TypeOf Elemento Is Block Then DirectCast(Elemento, Block).TextAlignment = Ler_Alinhamento(Valor.ToLowerInvariant(), DirectCast(Elemento, Block).TextAlignment)
                    If TypeOf Elemento Is TableCell Then DirectCast(Elemento, TableCell).TextAlignment = Ler_Alinhamento(Valor.ToLowerInvariant(), DirectCast(Elemento, TableCell).TextAlignment)
                Case "margin-top"
                    If TypeOf Elemento Is Block Then
                        Dim B = DirectCast(Elemento, Block)
                        B.Margin = New Thickness(Margem(B.Margin.Left), Ler_Tamanho(Valor), Margem(B.Margin.Right), B.Margin.Bottom)
                    End If
                Case "margin-bottom"
                    If TypeOf Elemento Is Block Then
                        Dim B = DirectCast(Elemento, Block)
                        B.Margin = New Thickness(Margem(B.Margin.Left), B.Margin.Top, Margem(B.Margin.Right), Ler_Tamanho(Valor))
                    End If
            End Select
        Next
    End Sub

    Private Shared Function Margem(Valor As Double) As Double
        Return If(Double.IsNaN(Valor), 0, Valor)
    End Function

    ''' <summary>A CSS length in device-independent pixels (pt, px, em and the named sizes).</summary>
    Private Shared Function Ler_Tamanho(Valor As String) As Double
        Valor = Valor.Trim().ToLowerInvariant()
        Select Case Valor
            Case "xx-small" : Return 9
            Case "x-small" : Return 10
            Case "small" : Return 13
            Case "medium" : Return 16
            Case "large" : Return 18
            Case "x-large" : Return 24
            Case "xx-large" : Return 32
        End Select
        Dim Numero = Text.RegularExpressions.Regex.Match(Valor, "^[0-9.]+")
        Dim N As Double
        If Not Numero.Success OrElse Not Double.TryParse(Numero.Value, NumberStyles.Float, CultureInfo.InvariantCulture, N) Then Return 0
        If Valor.EndsWith("pt") Then Return N * 96 / 72
        If Valor.EndsWith("em") Then Return N * 16
        Return N
    End Function

    Private Shared Function Ler_Cor(Valor As String) As Brush
        If String.IsNullOrWhiteSpace(Valor) Then Return Nothing
        Valor = Valor.Trim()
        Dim Rgb = Text.RegularExpressions.Regex.Match(Valor, "rgba?\(\s*(\d+)\s*,\s*(\d+)\s*,\s*(\d+)")
        Try
            If Rgb.Success Then Return New SolidColorBrush(Color.FromRgb(CByte(Rgb.Groups(1).Value), CByte(Rgb.Groups(2).Value), CByte(Rgb.Groups(3).Value)))
            Return New SolidColorBrush(CType(ColorConverter.ConvertFromString(Valor), Color))
        Catch ex As FormatException
            Return Nothing
        Catch ex As OverflowException
            Return Nothing
        End Try
    End Function

#End Region

#Region "document -> HTML"

    Friend Shared Function Para_HTML(Documento As FlowDocument) As String
        Dim Saida As New StringBuilder()
        Saida.Append("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8""></head><body")
        Saida.Append(" style=""font-family:'").Append(WebUtility.HtmlEncode(Documento.FontFamily.Source)).Append("';font-size:")
        Saida.Append(Pontos(Documento.FontSize)).Append("pt"">")
        Escrever_Blocos(Documento.Blocks, Saida)
        Saida.Append("</body></html>")
        Return Saida.ToString()
    End Function

    Private Shared Function Pontos(Pixels As Double) As String
        Return Math.Round(Pixels * 72 / 96, 1).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub Escrever_Blocos(Blocos As IEnumerable(Of Block), Saida As StringBuilder)
        For Each Bloco In Blocos
            If TypeOf Bloco Is System.Windows.Documents.Paragraph Then
                Dim Paragrafo = DirectCast(Bloco, System.Windows.Documents.Paragraph)
                Saida.Append("<p style=""").Append(Estilo_Bloco(Paragrafo)).Append(""">")
                Escrever_Inlines(Paragrafo.Inlines, Saida)
                Saida.Append("</p>")
            ElseIf TypeOf Bloco Is System.Windows.Documents.Section Then
                Saida.Append("<div style=""").Append(Estilo_Bloco(Bloco)).Append(""">")
                Escrever_Blocos(DirectCast(Bloco, System.Windows.Documents.Section).Blocks, Saida)
                Saida.Append("</div>")
            ElseIf TypeOf Bloco Is System.Windows.Documents.List Then
                Dim Lista = DirectCast(Bloco, System.Windows.Documents.List)
                Dim Marca = If(Lista.MarkerStyle = TextMarkerStyle.Decimal OrElse Lista.MarkerStyle = TextMarkerStyle.LowerLatin OrElse
                               Lista.MarkerStyle = TextMarkerStyle.UpperLatin OrElse Lista.MarkerStyle = TextMarkerStyle.LowerRoman OrElse
                               Lista.MarkerStyle = TextMarkerStyle.UpperRoman, "ol", "ul")
                Saida.Append("<").Append(Marca).Append(">")
                For Each Item In Lista.ListItems
                    Saida.Append("<li>")
                    Escrever_Blocos(Item.Blocks, Saida)
                    Saida.Append("</li>")
                Next
                Saida.Append("</").Append(Marca).Append(">")
            ElseIf TypeOf Bloco Is Table Then
                Saida.Append("<table border=""1"" cellspacing=""0"" cellpadding=""2"" style=""border-collapse:collapse"">")
                For Each Grupo In DirectCast(Bloco, Table).RowGroups
                    For Each Linha In Grupo.Rows
                        Saida.Append("<tr>")
                        For Each Celula In Linha.Cells
                            Saida.Append("<td")
                            If Celula.ColumnSpan > 1 Then Saida.Append(" colspan=""").Append(Celula.ColumnSpan).Append("""")
                            Saida.Append(">")
                            Escrever_Blocos(Celula.Blocks, Saida)
                            Saida.Append("</td>")
                        Next
                        Saida.Append("</tr>")
                    Next
                Next
                Saida.Append("</table>")
            ElseIf TypeOf Bloco Is BlockUIContainer Then
                Escrever_Imagem(TryCast(DirectCast(Bloco, BlockUIContainer).Child, System.Windows.Controls.Image), Saida)
            End If
        Next
    End Sub

    Private Shared Function Estilo_Bloco(Bloco As Block) As String
        Dim Estilo As New StringBuilder()
        Dim M = Bloco.Margin
        Estilo.Append("margin:").Append(Pixels(M.Top)).Append(" ").Append(Pixels(M.Right)).Append(" ").Append(Pixels(M.Bottom)).Append(" ").Append(Pixels(M.Left)).Append(";")
        If Bloco.ReadLocalValue(Block.TextAlignmentProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Append("text-align:").Append(Bloco.TextAlignment.ToString().ToLowerInvariant()).Append(";")
        End If
        Estilo.Append(Estilo_Texto(Bloco))
        Return Estilo.ToString()
    End Function

    Private Shared Function Pixels(Valor As Double) As String
        Return If(Double.IsNaN(Valor), "1em", Math.Round(Valor, 1).ToString(CultureInfo.InvariantCulture) & "px")
    End Function

    ''' <summary>The text formatting set on the element itself (not inherited), as CSS.</summary>
    Private Shared Function Estilo_Texto(Elemento As TextElement) As String
        Dim Estilo As New StringBuilder()
        If Elemento.ReadLocalValue(TextElement.FontWeightProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Append("font-weight:").Append(If(Elemento.FontWeight.ToOpenTypeWeight() >= 600, "bold", "normal")).Append(";")
        End If
        If Elemento.ReadLocalValue(TextElement.FontStyleProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Append("font-style:").Append(If(Elemento.FontStyle = FontStyles.Normal, "normal", "italic")).Append(";")
        End If
        If Elemento.ReadLocalValue(TextElement.FontSizeProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Append("font-size:").Append(Pontos(Elemento.FontSize)).Append("pt;")
        End If
        If Elemento.ReadLocalValue(TextElement.FontFamilyProperty) IsNot DependencyProperty.UnsetValue Then
            Estilo.Append("font-family:'").Append(WebUtility.HtmlEncode(Elemento.FontFamily.Source)).Append("';")
        End If
        If Elemento.ReadLocalValue(TextElement.ForegroundProperty) IsNot DependencyProperty.UnsetValue AndAlso TypeOf Elemento.Foreground Is SolidColorBrush Then
            Estilo.Append("color:").Append(Cor_Html(DirectCast(Elemento.Foreground, SolidColorBrush).Color)).Append(";")
        End If
        If Elemento.ReadLocalValue(TextElement.BackgroundProperty) IsNot DependencyProperty.UnsetValue AndAlso TypeOf Elemento.Background Is SolidColorBrush Then
            Estilo.Append("background-color:").Append(Cor_Html(DirectCast(Elemento.Background, SolidColorBrush).Color)).Append(";")
        End If
        If TypeOf Elemento Is Inline AndAlso Elemento.ReadLocalValue(Inline.TextDecorationsProperty) IsNot DependencyProperty.UnsetValue Then
            Dim Decoracoes = DirectCast(Elemento, Inline).TextDecorations
            If Decoracoes IsNot Nothing AndAlso Decoracoes.Count > 0 Then
                Estilo.Append("text-decoration:").Append(If(Decoracoes.Any(Function(D) D.Location = TextDecorationLocation.Strikethrough), "line-through", "underline")).Append(";")
            End If
        End If
        Return Estilo.ToString()
    End Function

    Private Shared Function Cor_Html(Cor As Color) As String
        Return "#" & Cor.R.ToString("x2") & Cor.G.ToString("x2") & Cor.B.ToString("x2")
    End Function

    Private Shared Sub Escrever_Inlines(Inlines As InlineCollection, Saida As StringBuilder)
        For Each Elemento In Inlines
            If TypeOf Elemento Is Run Then
                Dim Estilo = Estilo_Texto(Elemento)
                Dim Texto = WebUtility.HtmlEncode(DirectCast(Elemento, Run).Text).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace("  ", "&nbsp; ")
                If Estilo = "" Then
                    Saida.Append(Texto)
                Else
                    Saida.Append("<span style=""").Append(Estilo).Append(""">").Append(Texto).Append("</span>")
                End If
            ElseIf TypeOf Elemento Is LineBreak Then
                Saida.Append("<br>")
            ElseIf TypeOf Elemento Is Hyperlink Then
                Dim Link = DirectCast(Elemento, Hyperlink)
                Saida.Append("<a href=""").Append(WebUtility.HtmlEncode(If(Link.NavigateUri?.ToString(), ""))).Append(""" style=""").Append(Estilo_Texto(Link)).Append(""">")
                Escrever_Inlines(Link.Inlines, Saida)
                Saida.Append("</a>")
            ElseIf TypeOf Elemento Is Span Then
                Saida.Append("<span style=""").Append(Estilo_Texto(Elemento)).Append(""">")
                Escrever_Inlines(DirectCast(Elemento, Span).Inlines, Saida)
                Saida.Append("</span>")
            ElseIf TypeOf Elemento Is InlineUIContainer Then
                Escrever_Imagem(TryCast(DirectCast(Elemento, InlineUIContainer).Child, System.Windows.Controls.Image), Saida)
            End If
        Next
    End Sub

    ''' <summary>A picture of the document is written into the HTML itself (a data: address in PNG).</summary>
    Private Shared Sub Escrever_Imagem(Figura As System.Windows.Controls.Image, Saida As StringBuilder)
        Dim Fonte = TryCast(Figura?.Source, Imaging.BitmapSource)
        If Fonte Is Nothing Then Exit Sub
        Dim Codificador As New Imaging.PngBitmapEncoder()
        Codificador.Frames.Add(Imaging.BitmapFrame.Create(Fonte))
        Using Memoria As New IO.MemoryStream()
            Codificador.Save(Memoria)
            Saida.Append("<img src=""data:image/png;base64,").Append(Convert.ToBase64String(Memoria.ToArray())).Append("""")
        End Using
        If Not Double.IsNaN(Figura.Width) Then Saida.Append(" width=""").Append(CInt(Figura.Width)).Append("""")
        If Not Double.IsNaN(Figura.Height) Then Saida.Append(" height=""").Append(CInt(Figura.Height)).Append("""")
        Saida.Append(">")
    End Sub

#End Region

End Class
