Imports System.Text

Namespace WPF

    ' Stand-in for TXTextControl.WPF.TextControl (TX Text Control for WPF): a rich text editor (WPF's RichTextBox) that
    ' loads and saves its document as RTF, HTML, plain text or its own format, loads the text of PDF and Word files for
    ' reading, is zoomed by ZoomFactor (percent), lets the user edit, only select or only read (EditMode), and splits its
    ' document into printed pages (GetPages).
    Public Class TextControl
        Inherits RichTextBox

        Public Shared ReadOnly ZoomFactorProperty As DependencyProperty = DependencyProperty.Register("ZoomFactor", GetType(Integer), GetType(TextControl), New PropertyMetadata(100, AddressOf ZoomFactor_Alterado))

        Private _EditMode As EditMode = EditMode.Edit

        Public Sub New()
            Sections = New SectionCollection()
            Images = New ImageCollection(Me)
            VerticalScrollBarVisibility = ScrollBarVisibility.Auto
            ResetContents()
        End Sub

        Public Property ZoomFactor As Integer
            Get
                Return CType(GetValue(ZoomFactorProperty), Integer)
            End Get
            Set(value As Integer)
                SetValue(ZoomFactorProperty, value)
            End Set
        End Property

        Private Shared Sub ZoomFactor_Alterado(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim Escala = Math.Max(1, CInt(e.NewValue)) / 100.0
            DirectCast(d, TextControl).LayoutTransform = New ScaleTransform(Escala, Escala)
        End Sub

        ''' <summary>Ctrl with the mouse wheel zooms the document in steps of 10 %, from 10 % to 400 %.</summary>
        Protected Overrides Sub OnPreviewMouseWheel(e As System.Windows.Input.MouseWheelEventArgs)
            If (System.Windows.Input.Keyboard.Modifiers And System.Windows.Input.ModifierKeys.Control) <> 0 Then
                SetCurrentValue(ZoomFactorProperty, Math.Max(10, Math.Min(400, ZoomFactor + If(e.Delta > 0, 10, -10))))
                e.Handled = True
                Exit Sub
            End If
            MyBase.OnPreviewMouseWheel(e)
        End Sub

        ''' <summary>Edit and ReadAndWrite let the user type; ReadAndSelect only select and copy; ReadOnly only read.</summary>
        Public Property EditMode As EditMode
            Get
                Return _EditMode
            End Get
            Set(value As EditMode)
                _EditMode = value
                IsReadOnly = (value = EditMode.ReadOnly OrElse value = EditMode.ReadAndSelect)
                Focusable = (value <> EditMode.ReadOnly)
                IsReadOnlyCaretVisible = (value = EditMode.ReadAndSelect)
            End Set
        End Property

        Public ReadOnly Property Sections As SectionCollection

        Public ReadOnly Property Images As ImageCollection

        Public ReadOnly Property Paragraphs As ParagraphCollection
            Get
                Return New ParagraphCollection(Document)
            End Get
        End Property

        ''' <summary>Starts an empty document with the default page layout.</summary>
        Public Sub ResetContents()
            Document = New FlowDocument(New System.Windows.Documents.Paragraph()) With {.FontFamily = FontFamily, .FontSize = FontSize}
            Sections(1).Format.Landscape = False
        End Sub

        ''' <summary>Deletes the selected text.</summary>
        Public Sub Clear()
            Selection.Text = ""
        End Sub

#Region "Load"

        Public Sub Load(Dados As String, Formato As StringStreamType)
            Carregar(Encoding.UTF8.GetBytes(If(Dados, "")), CInt(Formato), Nothing)
        End Sub

        Public Sub Load(Arquivo As String, Formato As StreamType)
            Load(Arquivo, Formato, Nothing)
        End Sub

        Public Sub Load(Arquivo As String, Formato As StreamType, Configuracao As LoadSettings)
            Carregar(IO.File.ReadAllBytes(Arquivo), CInt(Formato), Configuracao)
        End Sub

        Public Sub Load(Dados As Byte(), Formato As BinaryStreamType)
            Load(Dados, Formato, Nothing)
        End Sub

        Public Sub Load(Dados As Byte(), Formato As BinaryStreamType, Configuracao As LoadSettings)
            Carregar(Dados, CInt(Formato), Configuracao)
        End Sub

        Private Sub Carregar(Dados As Byte(), Codigo As Integer, Configuracao As LoadSettings)
            Dim Novo As FlowDocument
            Select Case Codigo
                Case StreamType.HTMLFormat
                    Novo = Conversor_HTML.Para_Documento(Ler_Texto(Dados))
                Case StreamType.RichTextFormat
                    Novo = Ler_Intervalo(Dados, DataFormats.Rtf)
                Case StreamType.PlainText
                    Novo = Documento_Texto(Ler_Texto(Dados))
                Case StreamType.AdobePDF
                    Novo = Importacao_PDF.Para_Documento(Dados, If(Configuracao, New LoadSettings()).PDFImportSettings)
                Case StreamType.WordprocessingML
                    Novo = Importacao_Word.Para_Documento(Dados)
                Case StreamType.MSWord
                    Dim Texto = Importacao_Word_97.Texto(Dados)
                    Novo = If(Texto Is Nothing, Ler_Formato_Interno(Dados), Documento_Texto(Texto))
                Case StreamType.InternalFormat
                    Novo = Ler_Formato_Interno(Dados)
                Case Else
                    Throw New ArgumentException("Unknown document format " & Codigo & ".")
            End Select
            If Novo.ReadLocalValue(FlowDocument.FontFamilyProperty) Is DependencyProperty.UnsetValue Then Novo.FontFamily = FontFamily
            If Novo.ReadLocalValue(FlowDocument.FontSizeProperty) Is DependencyProperty.UnsetValue Then Novo.FontSize = FontSize
            Document = Novo
        End Sub

        ''' <summary>Text in UTF-8 (or UTF-16 with its mark); bytes that are not valid UTF-8 are read as Windows-1252.</summary>
        Private Shared Function Ler_Texto(Dados As Byte()) As String
            Using Leitor As New IO.StreamReader(New IO.MemoryStream(Dados), New UTF8Encoding(False, True), True)
                Try
                    Return Leitor.ReadToEnd()
                Catch ex As DecoderFallbackException
                    Return Encoding.GetEncoding(1252).GetString(Dados)
                End Try
            End Using
        End Function

        Private Shared Function Ler_Intervalo(Dados As Byte(), Formato As String) As FlowDocument
            Dim Novo As New FlowDocument()
            Using Memoria As New IO.MemoryStream(Dados)
                Call New TextRange(Novo.ContentStart, Novo.ContentEnd).Load(Memoria, Formato)
            End Using
            Return Novo
        End Function

        Private Shared Function Documento_Texto(Texto As String) As FlowDocument
            Dim Novo As New FlowDocument()
            For Each Linha In Texto.Replace(vbCrLf, vbLf).Split(ChrW(10))
                Novo.Blocks.Add(New System.Windows.Documents.Paragraph(New Run(Linha)) With {.Margin = New Thickness(0)})
            Next
            Return Novo
        End Function

        ''' <summary>The control's own format is the WPF document package; RTF and plain text are read as such.</summary>
        Private Shared Function Ler_Formato_Interno(Dados As Byte()) As FlowDocument
            If Dados.Length >= 5 AndAlso Encoding.ASCII.GetString(Dados, 0, 5) = "{\rtf" Then Return Ler_Intervalo(Dados, DataFormats.Rtf)
            If Dados.Length >= 2 AndAlso Dados(0) = AscW("P"c) AndAlso Dados(1) = AscW("K"c) Then Return Ler_Intervalo(Dados, DataFormats.XamlPackage)
            Return Documento_Texto(Ler_Texto(Dados))
        End Function

#End Region

#Region "Save"

        Public Sub Save(ByRef Dados As String, Formato As StringStreamType)
            Select Case Formato
                Case StringStreamType.HTMLFormat
                    Dados = Conversor_HTML.Para_HTML(Document)
                Case StringStreamType.RichTextFormat
                    Dados = Encoding.ASCII.GetString(Gravar_Intervalo(Document, DataFormats.Rtf))
                Case Else
                    Dados = New TextRange(Document.ContentStart, Document.ContentEnd).Text
            End Select
        End Sub

        Private Shared Function Gravar_Intervalo(Documento As FlowDocument, Formato As String) As Byte()
            Using Memoria As New IO.MemoryStream()
                Call New TextRange(Documento.ContentStart, Documento.ContentEnd).Save(Memoria, Formato)
                Return Memoria.ToArray()
            End Using
        End Function

#End Region

#Region "Pages"

        ''' <summary>The document split into pages of its section's layout, as they would print.</summary>
        Public Function GetPages() As List(Of Page)
            Dim Formato = Sections(1).Format
            Dim Copia = Ler_Intervalo(Gravar_Intervalo(Document, DataFormats.XamlPackage), DataFormats.XamlPackage)
            Copia.FontFamily = Document.FontFamily
            Copia.FontSize = Document.FontSize
            Copia.PageWidth = Formato.Tamanho_Pagina.Width
            Copia.PageHeight = Formato.Tamanho_Pagina.Height
            Copia.PagePadding = Formato.Margens
            Copia.ColumnWidth = Double.PositiveInfinity

            Dim Paginador = DirectCast(Copia, IDocumentPaginatorSource).DocumentPaginator
            Paginador.ComputePageCount()
            Dim Paginas As New List(Of Page)
            For Indice = 0 To Paginador.PageCount - 1
                Paginas.Add(New Page(Paginador, Indice, 1))
            Next
            Return Paginas
        End Function

#End Region

    End Class

End Namespace
