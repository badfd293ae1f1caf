Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Xml.Linq
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados

''' <summary>
''' The DANFE (auxiliary document of the NF-e / NFC-e) of authorised notes, drawn from their XML: issuer, access key and
''' protocol, recipient, items and totals, one page per note. Shown in a window to print, or sent to the printer at once.
''' </summary>
Public Class Classe_Danfe
    Implements IClasse_Danfe

    Public Sub Abrir_Danfe(Controlador As Classe_Movimento_NFe, Identificacao As Identificacao_Documento,
                           Optional Ordens_Movimento As IEnumerable(Of Integer) = Nothing, Optional Imprimir_Direto As Boolean = False) Implements IClasse_Danfe.Abrir_Danfe
        Dim Notas As New List(Of View_Movimento_Resumo_NFe)
        If Ordens_Movimento IsNot Nothing Then
            For Each Ordem In Ordens_Movimento.Distinct()
                If Controlador.Acha1(Ordem, Identificacao) Then Notas.Add(Controlador.Linha)
            Next
        ElseIf Controlador.Item_Selecionado IsNot Nothing Then
            Notas.Add(Controlador.Item_Selecionado)
        ElseIf Controlador.Controlador_Movimento IsNot Nothing AndAlso Controlador.Acha1(Controlador.Controlador_Movimento.Linha.Ordem, Identificacao) Then
            Notas.Add(Controlador.Linha)
        End If
        Notas = Notas.Where(Function(N) Not String.IsNullOrEmpty(N.Protocolo_Autorizacao)).ToList()
        If Notas.Count = 0 Then Throw New InvalidOperationException("Nenhuma nota autorizada para imprimir o DANFE.")
        If Notas.Any(Function(N) String.IsNullOrEmpty(N.XML_NFe)) Then Throw New S9_Excecao.Excecoes.NFe.Sem_XML_Para_Deserializar()

        Dim Documento As New FlowDocument With {.PagePadding = New Thickness(40), .FontFamily = New Media.FontFamily("Arial"), .FontSize = 10}
        For Each Nota In Notas
            For Each Bloco In Montar_Danfe(Nota)
                Documento.Blocks.Add(Bloco)
            Next
        Next

        If Imprimir_Direto Then
            Dim Impressao As New PrintDialog
            Documento.PageHeight = Impressao.PrintableAreaHeight
            Documento.PageWidth = Impressao.PrintableAreaWidth
            Impressao.PrintDocument(DirectCast(Documento, IDocumentPaginatorSource).DocumentPaginator, "DANFE")
        Else
            Dim Janela As New Window With {.Title = "DANFE", .Width = 800, .Height = 900, .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                                           .Content = New FlowDocumentReader With {.Document = Documento}}
            Janela.Show()
        End If
    End Sub

    ''' <summary>The blocks of the DANFE of one note, read from its XML.</summary>
    Private Shared Function Montar_Danfe(Nota As View_Movimento_Resumo_NFe) As IEnumerable(Of Block)
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim XML = XDocument.Parse(Nota.XML_NFe)
        Dim Valor = Function(Pai As XElement, Nome As String) If(Pai?.Element(N + Nome)?.Value, "")
        Dim Emit = XML.Descendants(N + "emit").FirstOrDefault()
        Dim Dest = XML.Descendants(N + "dest").FirstOrDefault()
        Dim Ide = XML.Descendants(N + "ide").FirstOrDefault()
        Dim Tot = XML.Descendants(N + "ICMSTot").FirstOrDefault()
        Dim Chave As String = Nota.Chave_Acesso
        Dim Chave_Formatada As String = String.Join(" ", Enumerable.Range(0, (Chave.Length + 3) \ 4).Select(Function(I) Chave.Substring(I * 4, Math.Min(4, Chave.Length - I * 4))))

        Dim Blocos As New List(Of Block)
        Blocos.Add(New Paragraph(New Bold(New Run(If(Nota.Modelo = "65", "DANFE NFC-e", "DANFE") & " - " & Valor(Emit, "xNome")))) With {.FontSize = 14, .BreakPageBefore = True})
        Blocos.Add(New Paragraph(New Run("CNPJ: " & Valor(Emit, "CNPJ") & "   IE: " & Valor(Emit, "IE") & vbLf &
                                         "Nº " & Valor(Ide, "nNF") & "   Série " & Valor(Ide, "serie") & "   Emissão: " & Valor(Ide, "dhEmi") & vbLf &
                                         "Natureza da operação: " & Valor(Ide, "natOp") & vbLf &
                                         "Chave de acesso: " & Chave_Formatada & vbLf &
                                         "Protocolo de autorização: " & Nota.Protocolo_Autorizacao)))
        If Dest IsNot Nothing Then
            Blocos.Add(New Paragraph(New Run("Destinatário: " & Valor(Dest, "xNome") & "   " & If(Valor(Dest, "CNPJ") <> "", "CNPJ " & Valor(Dest, "CNPJ"), "CPF " & Valor(Dest, "CPF")))))
        End If

        Dim Tabela As New Table With {.CellSpacing = 0}
        For Each Largura In {70, 260, 40, 70, 80, 80}
            Tabela.Columns.Add(New TableColumn With {.Width = New GridLength(Largura)})
        Next
        Dim Grupo As New TableRowGroup
        Dim Linha_Tabela = Function(Negrito As Boolean, Celulas As String()) As TableRow
                               Dim Linha As New TableRow
                               For Each Texto In Celulas
                                   Dim Corrida As Inline = New Run(Texto)
                                   If Negrito Then Corrida = New Bold(Corrida)
                                   Linha.Cells.Add(New TableCell(New Paragraph(Corrida)))
                               Next
                               Return Linha
                           End Function
        Grupo.Rows.Add(Linha_Tabela(True, {"Código", "Descrição", "CFOP", "Qtde", "Vl. Unit.", "Vl. Total"}))
        For Each Produto In XML.Descendants(N + "prod")
            Grupo.Rows.Add(Linha_Tabela(False, {Valor(Produto, "cProd"), Valor(Produto, "xProd"), Valor(Produto, "CFOP"), Valor(Produto, "qCom"), Valor(Produto, "vUnCom"), Valor(Produto, "vProd")}))
        Next
        Tabela.RowGroups.Add(Grupo)
        Blocos.Add(Tabela)

        Blocos.Add(New Paragraph(New Bold(New Run("Valor dos produtos: " & Valor(Tot, "vProd") & "   Desconto: " & Valor(Tot, "vDesc") & "   Valor da nota: " & Valor(Tot, "vNF")))))
        Return Blocos
    End Function

End Class
