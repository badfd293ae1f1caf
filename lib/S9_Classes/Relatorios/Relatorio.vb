Imports System.Drawing
Imports System.IO
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging

''' <summary>
''' Opening of the printed reports: the rows of a list laid out by a Modelo_Relatorio, shown in a
''' preview window (with its print button) or sent straight to the printer. Retorno_Foco is the
''' control that gets the focus back when the preview closes.
''' </summary>
Public Module Relatorio

    Private Const Pontos_Por_Polegada As Double = 96

    ''' <summary>
    ''' The control (UIElement) focused when the next report preview closes (the screen's print button).
    ''' </summary>
    Public Property Retorno_Foco As Object

    ''' <summary>
    ''' Prints the rows of Lista with the layout Modelo. Imprimir_Direto: sent to the printer without
    ''' preview; else a preview window opens. Impressao: the kind of printing the caller names
    ''' (Classe_Configuracao_Impressoras.Impressoes); the printer is Impressora when given, else the
    ''' system's default. Titulo_Janela: the caption of the preview. Aguardar: the preview is modal.
    ''' </summary>
    Public Sub Abrir(Lista As IEnumerable, Modelo As Modelo_Relatorio,
                     Optional Imprimir_Direto As Boolean = False,
                     Optional Impressao As Object = Nothing,
                     Optional Impressora As String = Nothing,
                     Optional Titulo_Janela As String = "",
                     Optional Aguardar As Boolean = False)
        If Lista Is Nothing Then Lista = New Object() {}
        Retirar_Esperas()
        If Imprimir_Direto Then
            Imprimir(Lista, Modelo, Impressora, False)
            Focar_Retorno()
            Exit Sub
        End If

        Dim Leitor As New FlowDocumentReader With {.ViewingMode = FlowDocumentReaderViewingMode.Page,
                                                   .Document = Montar_Documento(Lista, Modelo)}
        Dim Botao_Imprimir As New Button With {.Content = "Imprimir", .Padding = New Thickness(12, 3, 12, 3), .Margin = New Thickness(4)}
        AddHandler Botao_Imprimir.Click, Sub() Imprimir(Lista, Modelo, Impressora, True)
        Dim Barra As New ToolBar
        Barra.Items.Add(Botao_Imprimir)
        Dim Painel As New DockPanel
        DockPanel.SetDock(Barra, Dock.Top)
        Painel.Children.Add(Barra)
        Painel.Children.Add(Leitor)

        Dim Janela As New Window With {.Title = If(String.IsNullOrEmpty(Titulo_Janela), Modelo.Titulo.Texto_Impresso(), Titulo_Janela),
                                       .Content = Painel, .Width = 900, .Height = 700,
                                       .WindowStartupLocation = WindowStartupLocation.CenterScreen}
        If Application.Current IsNot Nothing AndAlso Application.Current.MainWindow IsNot Nothing AndAlso
           Application.Current.MainWindow IsNot Janela AndAlso Application.Current.MainWindow.IsVisible Then
            Janela.Owner = Application.Current.MainWindow
        End If
        AddHandler Janela.Closed, Sub() Focar_Retorno()
        If Aguardar Then Janela.ShowDialog() Else Janela.Show()
    End Sub

    ''' <summary>
    ''' Opens a layout that brings its rows (DataSource), or the rows of Lista when given, as Abrir
    ''' does; Paisagem lays the pages lying.
    ''' </summary>
    Public Sub Abrir1(Modelo As Modelo_Relatorio,
                      Optional Imprimir_Direto As Boolean = False,
                      Optional Aguardar As Boolean = False,
                      Optional Impressao As Object = Nothing,
                      Optional Impressora As String = Nothing,
                      Optional Lista As IEnumerable = Nothing,
                      Optional Titulo_Janela As String = "",
                      Optional Paisagem As Boolean = False)
        If Paisagem Then Modelo.Paisagem = True
        Abrir(If(Lista, Modelo.DataSource), Modelo, Imprimir_Direto, Impressao, Impressora, Titulo_Janela, Aguardar)
    End Sub

    ''' <summary>Asks which printer to use; Nome is "" when the user cancels.</summary>
    Public Function Mostrar_Tela_Selecionar_Impressora() As Impressora_Selecionada
        Dim Dialogo As New PrintDialog
        If Dialogo.ShowDialog() <> True OrElse Dialogo.PrintQueue Is Nothing Then Return New Impressora_Selecionada With {.Nome = ""}
        Return New Impressora_Selecionada With {.Nome = Dialogo.PrintQueue.FullName}
    End Function

    ''' <summary>
    ''' Prints the rows of Lista with the layout Modelo on Impressora (the default printer when not
    ''' given); Escolher shows the printer dialog first. False when the dialog was cancelled.
    ''' </summary>
    Public Function Imprimir(Lista As IEnumerable, Modelo As Modelo_Relatorio, Optional Impressora As String = Nothing, Optional Escolher As Boolean = True) As Boolean
        Dim Dialogo As New PrintDialog
        If Not String.IsNullOrEmpty(Impressora) Then Dialogo.PrintQueue = New LocalPrintServer().GetPrintQueue(Impressora)
        If Escolher AndAlso Dialogo.ShowDialog() <> True Then Return False

        Dim Documento = Montar_Documento(Lista, Modelo)
        Documento.PageWidth = Dialogo.PrintableAreaWidth
        Documento.PageHeight = Dialogo.PrintableAreaHeight
        Documento.ColumnWidth = Double.PositiveInfinity
        Dialogo.PrintDocument(DirectCast(Documento, IDocumentPaginatorSource).DocumentPaginator, Modelo.Titulo.Texto_Impresso())
        Return True
    End Function

    ''' <summary>
    ''' The printed page of a report: the logo, title and header fields, then for each group its
    ''' caption, rows and subtotals, then the grand totals and the count of rows.
    ''' </summary>
    Public Function Montar_Documento(Lista As IEnumerable, Modelo As Modelo_Relatorio) As FlowDocument
        Dim Documento As New FlowDocument With {.FontFamily = New Media.FontFamily("Segoe UI"), .FontSize = 11,
                                                .PagePadding = If(Modelo.Margens Is Nothing, New Thickness(40), Espessura(Modelo.Margens)), .ColumnWidth = Double.PositiveInfinity,
                                                .PageWidth = If(Modelo.Paisagem, 1122, 793), .PageHeight = If(Modelo.Paisagem, 793, 1122)}

        Dim Topo As New Paragraph With {.Margin = New Thickness(0, 0, 0, 4)}
        If Not String.IsNullOrEmpty(Modelo.Imagem.Caminho) AndAlso File.Exists(Modelo.Imagem.Caminho) Then
            Dim Logo As New Controls.Image With {.Source = New BitmapImage(New Uri(Path.GetFullPath(Modelo.Imagem.Caminho))),
                                                 .Width = Modelo.Imagem.Size.Width * Pontos_Por_Polegada,
                                                 .Height = Modelo.Imagem.Size.Height * Pontos_Por_Polegada,
                                                 .Margin = New Thickness(Modelo.Imagem.Location.X * Pontos_Por_Polegada, Modelo.Imagem.Location.Y * Pontos_Por_Polegada, 12, 0)}
            Topo.Inlines.Add(New InlineUIContainer(Logo))
        End If
        Topo.Inlines.Add(New Bold(New Run(Modelo.Titulo.Texto_Impresso())) With {.FontSize = 16})
        Documento.Blocks.Add(Topo)

        For Each Campo In Modelo.Campos_Cabecalho()
            Dim Texto = Campo.Texto_Impresso()
            If Texto = "" Then Continue For
            Documento.Blocks.Add(New Paragraph(New Run(If(String.IsNullOrEmpty(Campo.Rotulo), Texto, Campo.Rotulo & ": " & Texto))) With {.Margin = New Thickness(0)})
        Next

        Dim Linhas = Lista.Cast(Of Object).ToList()
        Dim Detalhe = Modelo.Campos_Detalhe()
        If Modelo.Colunas.Count = 0 AndAlso Detalhe.Count > 0 Then
            ' A form per row: its fields one under the other.
            For i = 0 To Linhas.Count - 1
                Dim Formulario As New Section With {.BreakPageBefore = Modelo.Quebrar_Pagina AndAlso i > 0, .Margin = New Thickness(0, If(Detalhe.Count > 1, 12, 0), 0, 0)}
                For Each Campo In Detalhe
                    Dim Texto = Modelo_Relatorio.Formatar(Modelo_Relatorio.Valor(Linhas(i), Campo.DataField), Campo.Formato)
                    Formulario.Blocks.Add(New Paragraph(New Run(If(String.IsNullOrEmpty(Campo.Rotulo), Texto, Campo.Rotulo & ": " & Texto))) With {.Margin = New Thickness(0)})
                Next
                Documento.Blocks.Add(Formulario)
            Next
            Return Documento
        End If

        Dim Agrupado = Not String.IsNullOrEmpty(Modelo.Campo_Grupo)
        Dim Primeiro = True
        For Each Grupo In Modelo.Agrupar(Linhas)
            Dim Secao As New Section With {.BreakPageBefore = Modelo.Quebrar_Pagina AndAlso Not Primeiro}
            Primeiro = False
            If Agrupado Then
                Secao.Blocks.Add(New Paragraph(New Bold(New Run(Modelo.Titulo_Grupo & Modelo_Relatorio.Formatar(Grupo.Chave, "")))) With {.Margin = New Thickness(0, 10, 0, 2)})
            End If
            Dim Tabela = Nova_Tabela(Modelo, Primeiro OrElse Agrupado)
            Dim Corpo = Tabela.RowGroups(0)
            For Each Linha In Grupo.Linhas
                Dim Linha_Tabela = Nova_Linha(Modelo, Function(C) Modelo_Relatorio.Formatar(Modelo_Relatorio.Valor(Linha, C.Campo), C.Formato), False)
                Dim Cor = If(String.IsNullOrEmpty(Modelo.Campo_Cor), Nothing, TryCast(Modelo_Relatorio.Valor(Linha, Modelo.Campo_Cor), String))
                If Not String.IsNullOrEmpty(Cor) Then Linha_Tabela.Background = DirectCast(New Media.BrushConverter().ConvertFromString(Cor), Media.Brush)
                Corpo.Rows.Add(Linha_Tabela)
            Next
            If Agrupado AndAlso Grupo.Totais.Count > 0 Then Corpo.Rows.Add(Linha_Total(Modelo, Grupo.Totais, "Total"))
            Secao.Blocks.Add(Tabela)
            Documento.Blocks.Add(Secao)
        Next

        Dim Totais = Modelo.Totais(Linhas)
        If Totais.Count > 0 Then
            Dim Tabela_Total = Nova_Tabela(Modelo, False)
            Tabela_Total.RowGroups(0).Rows.Add(Linha_Total(Modelo, Totais, "Total Geral"))
            Documento.Blocks.Add(Tabela_Total)
        End If
        Documento.Blocks.Add(New Paragraph(New Run(Linhas.Count & If(Linhas.Count = 1, " registro", " registros"))) With {.Margin = New Thickness(0, 8, 0, 0)})
        Return Documento
    End Function

    Private Function Espessura(Margens As System.Drawing.Printing.Margins) As Thickness
        Dim Fator = Pontos_Por_Polegada / 100
        Return New Thickness(Margens.Left * Fator, Margens.Top * Fator, Margens.Right * Fator, Margens.Bottom * Fator)
    End Function

    Private Function Nova_Tabela(Modelo As Modelo_Relatorio, Com_Titulos As Boolean) As Table
        Dim Tabela As New Table With {.CellSpacing = 0}
        For Each Coluna In Modelo.Colunas
            Tabela.Columns.Add(New TableColumn)
        Next
        Tabela.RowGroups.Add(New TableRowGroup)
        If Com_Titulos Then
            Dim Titulos = Nova_Linha(Modelo, Function(C) C.Titulo, True)
            Titulos.Background = Media.Brushes.Gainsboro
            Tabela.RowGroups(0).Rows.Add(Titulos)
        End If
        Return Tabela
    End Function

    Private Function Nova_Linha(Modelo As Modelo_Relatorio, Texto As Func(Of Coluna_Relatorio, String), Negrito As Boolean) As TableRow
        Dim Linha As New TableRow
        For Each Coluna In Modelo.Colunas
            Dim Conteudo As Inline = New Run(Texto(Coluna))
            If Negrito Then Conteudo = New Bold(Conteudo)
            Linha.Cells.Add(New TableCell(New Paragraph(Conteudo) With {
                                              .Margin = New Thickness(2, 1, 2, 1),
                                              .TextAlignment = If(Coluna.Somar OrElse Coluna.Formato.StartsWith("N") OrElse Coluna.Formato.StartsWith("C"), TextAlignment.Right, TextAlignment.Left)}))
        Next
        Return Linha
    End Function

    Private Function Linha_Total(Modelo As Modelo_Relatorio, Totais As Dictionary(Of String, Decimal), Rotulo As String) As TableRow
        Dim Primeira = Modelo.Colunas.FirstOrDefault()
        Dim Linha = Nova_Linha(Modelo, Function(C)
                                           If Totais.ContainsKey(C.Campo) Then Return Modelo_Relatorio.Formatar(Totais(C.Campo), C.Formato)
                                           Return If(C Is Primeira, Rotulo, "")
                                       End Function, True)
        Linha.Background = Media.Brushes.WhiteSmoke
        Return Linha
    End Function

    ''' <summary>
    ''' Takes away the wait overlays (Espera_Circular) over the screen of Retorno_Foco, the screen that asks for the report:
    ''' the screens show one while the report is read and open the report from its display, leaving it to go when the
    ''' report opens.
    ''' </summary>
    Private Sub Retirar_Esperas()
        Dim Elemento = TryCast(Retorno_Foco, DependencyObject)
        While Elemento IsNot Nothing
            Dim Painel = TryCast(Elemento, Panel)
            If Painel IsNot Nothing Then
                For Each Espera In Painel.Children.OfType(Of S9_Funcoes.Espera_Circular)().ToList()
                    S9_Funcoes.Modulo_Animacoes.Ocultar_Tela(Espera)
                Next
            End If
            Elemento = Media.VisualTreeHelper.GetParent(Elemento)
        End While
    End Sub

    Private Sub Focar_Retorno()
        If Retorno_Foco Is Nothing Then Exit Sub
        Dim Controle = TryCast(Retorno_Foco, UIElement)
        Retorno_Foco = Nothing
        If Controle IsNot Nothing Then Controle.Focus()
    End Sub

    ''' <summary>Puts the logo of the current branch in the picture of a report, at Location with Size (inches).</summary>
    Public Sub Aplica_Imagem(Imagem As Imagem_Relatorio, Location As PointF, Size As SizeF)
        Dim Filial As Object = S9_Ambiente.Ambiente.Filial_Atual.Instancia
        Imagem.Caminho = If(Filial Is Nothing, Nothing, CStr(Filial.Logotipo_Pequena))
        Imagem.Location = Location
        Imagem.Size = Size
    End Sub

    ''' <summary>The plain text of a text in RTF (an empty text gives "").</summary>
    Public Function ConvertRtfToText(Rtf As String) As String
        If String.IsNullOrEmpty(Rtf) Then Return ""
        Dim Documento As New FlowDocument
        Dim Intervalo As New TextRange(Documento.ContentStart, Documento.ContentEnd)
        Using Fluxo As New MemoryStream(System.Text.Encoding.Default.GetBytes(Rtf))
            Intervalo.Load(Fluxo, DataFormats.Rtf)
        End Using
        Return Intervalo.Text.TrimEnd(ChrW(13), ChrW(10))
    End Function

End Module
