Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Markup

''' <summary>
''' Texto com formatação das telas. Document, DocumentoRTF e RTF ligam o conteúdo a um texto RTF (ou
''' simples), Text ao texto simples; EditorHabilitado libera a edição; os TextoFluxo escritos dentro do
''' controle no XAML montam o documento (textos de ajuda).
''' </summary>
<ContentProperty("Fluxo")>
Public Class JaltaRioRichTextBox
    Inherits RichTextBox
    Implements IJaltaRioControleBasico

    Private _Atualizando As Boolean
    Private ReadOnly _Fluxo As New ObservableCollection(Of TextoFluxo)

    Public Sub New()
        AddHandler _Fluxo.CollectionChanged, Sub() Montar_Fluxo()
    End Sub

    ''' <summary>Os trechos do texto de ajuda, na ordem do XAML.</summary>
    Public ReadOnly Property Fluxo As ObservableCollection(Of TextoFluxo)
        Get
            Return _Fluxo
        End Get
    End Property

    Private Sub Montar_Fluxo()
        Dim Documento As New Documents.FlowDocument
        For Each Trecho As TextoFluxo In _Fluxo
            Documento.Blocks.Add(Trecho.Criar_Bloco())
        Next
        _Atualizando = True
        Try
            MyBase.Document = Documento
        Finally
            _Atualizando = False
        End Try
    End Sub

    Public Shared Shadows ReadOnly DocumentProperty As DependencyProperty = DependencyProperty.Register("Document", GetType(Object), GetType(JaltaRioRichTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Conteudo_Mudou))
    Public Shared ReadOnly DocumentoRTFProperty As DependencyProperty = DependencyProperty.Register("DocumentoRTF", GetType(String), GetType(JaltaRioRichTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Conteudo_Mudou))
    Public Shared ReadOnly RTFProperty As DependencyProperty = DependencyProperty.Register("RTF", GetType(String), GetType(JaltaRioRichTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Conteudo_Mudou))
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioRichTextBox), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Conteudo_Mudou))
    Public Shared ReadOnly EditorHabilitadoProperty As DependencyProperty = DependencyProperty.Register("EditorHabilitado", GetType(Boolean), GetType(JaltaRioRichTextBox), New PropertyMetadata(True, AddressOf Editor_Mudou))

    ''' <summary>O documento: um FlowDocument, ou o texto RTF (ou simples) que o preenche.</summary>
    Public Shadows Property Document As Object
        Get
            Return GetValue(DocumentProperty)
        End Get
        Set(value As Object)
            SetValue(DocumentProperty, value)
        End Set
    End Property

    Public Property DocumentoRTF As String
        Get
            Return CStr(GetValue(DocumentoRTFProperty))
        End Get
        Set(value As String)
            SetValue(DocumentoRTFProperty, value)
        End Set
    End Property

    Public Property RTF As String
        Get
            Return CStr(GetValue(RTFProperty))
        End Get
        Set(value As String)
            SetValue(RTFProperty, value)
        End Set
    End Property

    ''' <summary>O conteúdo como texto simples.</summary>
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property EditorHabilitado As Boolean
        Get
            Return CBool(GetValue(EditorHabilitadoProperty))
        End Get
        Set(value As Boolean)
            SetValue(EditorHabilitadoProperty, value)
        End Set
    End Property

    Private Shared Sub Editor_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        CType(d, JaltaRioRichTextBox).IsReadOnly = Not CBool(e.NewValue)
    End Sub

    Private Shared Sub Conteudo_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Caixa As JaltaRioRichTextBox = CType(d, JaltaRioRichTextBox)
        If Caixa._Atualizando Then Return
        Caixa._Atualizando = True
        Try
            If TypeOf e.NewValue Is Documents.FlowDocument Then
                MyBase_Document(Caixa, CType(e.NewValue, Documents.FlowDocument))
            ElseIf e.Property Is TextProperty Then
                MyBase_Document(Caixa, Documento_Texto(CStr(e.NewValue)))
            Else
                MyBase_Document(Caixa, Documento_Rtf(If(e.NewValue Is Nothing, "", e.NewValue.ToString())))
            End If
        Finally
            Caixa._Atualizando = False
        End Try
    End Sub

    Private Shared Sub MyBase_Document(Caixa As RichTextBox, Documento As Documents.FlowDocument)
        Caixa.Document = Documento
    End Sub

    Private Shared Function Documento_Texto(Texto As String) As Documents.FlowDocument
        Dim Documento As New Documents.FlowDocument
        For Each Linha As String In If(Texto, "").Replace(vbCrLf, vbLf).Split(ChrW(10))
            Documento.Blocks.Add(New Documents.Paragraph(New Documents.Run(Linha)))
        Next
        Return Documento
    End Function

    Private Shared Function Documento_Rtf(Texto As String) As Documents.FlowDocument
        If Not Texto.TrimStart().StartsWith("{\rtf") Then Return Documento_Texto(Texto)
        Dim Documento As New Documents.FlowDocument
        Dim Faixa As New Documents.TextRange(Documento.ContentStart, Documento.ContentEnd)
        Using Fluxo As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Texto))
            Faixa.Load(Fluxo, DataFormats.Rtf)
        End Using
        Return Documento
    End Function

    ''' <summary>O conteúdo em RTF.</summary>
    Public Function Texto_Rtf() As String
        Dim Faixa As New Documents.TextRange(MyBase.Document.ContentStart, MyBase.Document.ContentEnd)
        Using Fluxo As New MemoryStream()
            Faixa.Save(Fluxo, DataFormats.Rtf)
            Return System.Text.Encoding.UTF8.GetString(Fluxo.ToArray())
        End Using
    End Function

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
        MyBase.OnTextChanged(e)
        If _Atualizando Then Return
        _Atualizando = True
        Try
            If BindingOperations.IsDataBound(Me, TextProperty) Then SetCurrentValue(TextProperty, New Documents.TextRange(MyBase.Document.ContentStart, MyBase.Document.ContentEnd).Text.TrimEnd(ChrW(13), ChrW(10)))
            If BindingOperations.IsDataBound(Me, RTFProperty) Then SetCurrentValue(RTFProperty, Texto_Rtf())
            If BindingOperations.IsDataBound(Me, DocumentoRTFProperty) Then SetCurrentValue(DocumentoRTFProperty, Texto_Rtf())
            If BindingOperations.IsDataBound(Me, DocumentProperty) AndAlso Not TypeOf Document Is Documents.FlowDocument Then SetCurrentValue(DocumentProperty, Texto_Rtf())
        Finally
            _Atualizando = False
        End Try
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    Public Shared ReadOnly TextWrappingProperty As DependencyProperty = DependencyProperty.Register("TextWrapping", GetType(String), GetType(JaltaRioRichTextBox))
    Public Property TextWrapping As String
        Get
            Return CType(GetValue(TextWrappingProperty), String)
        End Get
        Set(value As String)
            SetValue(TextWrappingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tamanho_MinimoProperty As DependencyProperty = DependencyProperty.Register("Tamanho_Minimo", GetType(Double), GetType(JaltaRioRichTextBox))
    Public Property Tamanho_Minimo As Double
        Get
            Return CType(GetValue(Tamanho_MinimoProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Tamanho_MinimoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Plugin_PasteProperty As DependencyProperty = DependencyProperty.Register("Plugin_Paste", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property Plugin_Paste As Boolean
        Get
            Return CType(GetValue(Plugin_PasteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Plugin_PasteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Template_FrontProperty As DependencyProperty = DependencyProperty.Register("Template_Front", GetType(Object), GetType(JaltaRioRichTextBox))
    Public Property Template_Front As Object
        Get
            Return GetValue(Template_FrontProperty)
        End Get
        Set(value As Object)
            SetValue(Template_FrontProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_ClassesProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Classes", GetType(String), GetType(JaltaRioRichTextBox))
    Public Property Mostrar_Classes As String
        Get
            Return CType(GetValue(Mostrar_ClassesProperty), String)
        End Get
        Set(value As String)
            SetValue(Mostrar_ClassesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PlainTextProperty As DependencyProperty = DependencyProperty.Register("PlainText", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property PlainText As Boolean
        Get
            Return CType(GetValue(PlainTextProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(PlainTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AllowUndoRedoProperty As DependencyProperty = DependencyProperty.Register("AllowUndoRedo", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AllowUndoRedo As Boolean
        Get
            Return CType(GetValue(AllowUndoRedoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AllowUndoRedoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLengthProperty As DependencyProperty = DependencyProperty.Register("MaxLength", GetType(Integer), GetType(JaltaRioRichTextBox))
    Public Property MaxLength As Integer
        Get
            Return CType(GetValue(MaxLengthProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLengthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLinesProperty As DependencyProperty = DependencyProperty.Register("MaxLines", GetType(Integer), GetType(JaltaRioRichTextBox))
    Public Property MaxLines As Integer
        Get
            Return CType(GetValue(MaxLinesProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLinesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GroupNameProperty As DependencyProperty = DependencyProperty.Register("GroupName", GetType(String), GetType(JaltaRioRichTextBox))
    Public Property GroupName As String
        Get
            Return CType(GetValue(GroupNameProperty), String)
        End Get
        Set(value As String)
            SetValue(GroupNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityRemoveFormatProperty As DependencyProperty = DependencyProperty.Register("AbilityRemoveFormat", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityRemoveFormat As Boolean
        Get
            Return CType(GetValue(AbilityRemoveFormatProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityRemoveFormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityMoveProperty As DependencyProperty = DependencyProperty.Register("AbilityMove", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityMove As Boolean
        Get
            Return CType(GetValue(AbilityMoveProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityMoveProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityBulletedProperty As DependencyProperty = DependencyProperty.Register("AbilityBulleted", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityBulleted As Boolean
        Get
            Return CType(GetValue(AbilityBulletedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityBulletedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityCopyProperty As DependencyProperty = DependencyProperty.Register("AbilityCopy", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityCopy As Boolean
        Get
            Return CType(GetValue(AbilityCopyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityCopyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityCutProperty As DependencyProperty = DependencyProperty.Register("AbilityCut", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityCut As Boolean
        Get
            Return CType(GetValue(AbilityCutProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityCutProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityNumberedProperty As DependencyProperty = DependencyProperty.Register("AbilityNumbered", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityNumbered As Boolean
        Get
            Return CType(GetValue(AbilityNumberedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityNumberedProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityPasteProperty As DependencyProperty = DependencyProperty.Register("AbilityPaste", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityPaste As Boolean
        Get
            Return CType(GetValue(AbilityPasteProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityPasteProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioContextMenu_PrintProperty As DependencyProperty = DependencyProperty.Register("JaltaRioContextMenu_Print", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property JaltaRioContextMenu_Print As Boolean
        Get
            Return CType(GetValue(JaltaRioContextMenu_PrintProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioContextMenu_PrintProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityAlterAlignmentProperty As DependencyProperty = DependencyProperty.Register("AbilityAlterAlignment", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityAlterAlignment As Boolean
        Get
            Return CType(GetValue(AbilityAlterAlignmentProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityAlterAlignmentProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityAlterFontProperty As DependencyProperty = DependencyProperty.Register("AbilityAlterFont", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityAlterFont As Boolean
        Get
            Return CType(GetValue(AbilityAlterFontProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityAlterFontProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityAlterFontSizeProperty As DependencyProperty = DependencyProperty.Register("AbilityAlterFontSize", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityAlterFontSize As Boolean
        Get
            Return CType(GetValue(AbilityAlterFontSizeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityAlterFontSizeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityExcludeRegionProperty As DependencyProperty = DependencyProperty.Register("AbilityExcludeRegion", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityExcludeRegion As Boolean
        Get
            Return CType(GetValue(AbilityExcludeRegionProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityExcludeRegionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityFormatProperty As DependencyProperty = DependencyProperty.Register("AbilityFormat", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityFormat As Boolean
        Get
            Return CType(GetValue(AbilityFormatProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityFormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AbilityIncludeProperty As DependencyProperty = DependencyProperty.Register("AbilityInclude", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property AbilityInclude As Boolean
        Get
            Return CType(GetValue(AbilityIncludeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AbilityIncludeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CodigoProperty As DependencyProperty = DependencyProperty.Register("Codigo", GetType(String), GetType(JaltaRioRichTextBox))
    Public Property Codigo As String
        Get
            Return CType(GetValue(CodigoProperty), String)
        End Get
        Set(value As String)
            SetValue(CodigoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Startup_Inserir_Numero_MensagemProperty As DependencyProperty = DependencyProperty.Register("Startup_Inserir_Numero_Mensagem", GetType(Boolean), GetType(JaltaRioRichTextBox))
    Public Property Startup_Inserir_Numero_Mensagem As Boolean
        Get
            Return CType(GetValue(Startup_Inserir_Numero_MensagemProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Startup_Inserir_Numero_MensagemProperty, value)
        End Set
    End Property
    #End Region

End Class
