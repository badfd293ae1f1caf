Public Class JaltaRioRichTextBox
    Inherits RichTextBox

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

    Public Shared ReadOnly DocumentoRTFProperty As DependencyProperty = DependencyProperty.Register("DocumentoRTF", GetType(Object), GetType(JaltaRioRichTextBox))
    Public Property DocumentoRTF As Object
        Get
            Return CType(GetValue(DocumentoRTFProperty), Object)
        End Get
        Set(value As Object)
            SetValue(DocumentoRTFProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EditorHabilitadoProperty As DependencyProperty = DependencyProperty.Register("EditorHabilitado", GetType(Object), GetType(JaltaRioRichTextBox))
    Public Property EditorHabilitado As Object
        Get
            Return CType(GetValue(EditorHabilitadoProperty), Object)
        End Get
        Set(value As Object)
            SetValue(EditorHabilitadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(Object), GetType(JaltaRioRichTextBox))
    Public Property Text As Object
        Get
            Return CType(GetValue(TextProperty), Object)
        End Get
        Set(value As Object)
            SetValue(TextProperty, value)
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
            Return CType(GetValue(Template_FrontProperty), Object)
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

    Public Shared ReadOnly RTFProperty As DependencyProperty = DependencyProperty.Register("RTF", GetType(Object), GetType(JaltaRioRichTextBox))
    Public Property RTF As Object
        Get
            Return CType(GetValue(RTFProperty), Object)
        End Get
        Set(value As Object)
            SetValue(RTFProperty, value)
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
