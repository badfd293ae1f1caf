''' <summary>A plain text column of the grids, with its header, limits of width and tooltip under the names the screens use.</summary>
Public Class JaltaRioDataGridTextColumn
    Inherits DataGridTextColumn

    Public Shared ReadOnly TagProperty As DependencyProperty = DependencyProperty.Register("Tag", GetType(Object), GetType(JaltaRioDataGridTextColumn))

    Public Property Tag As Object
        Get
            Return GetValue(TagProperty)
        End Get
        Set(value As Object)
            SetValue(TagProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioTituloColunaProperty As DependencyProperty = DependencyProperty.Register("JaltaRioTituloColuna", GetType(String), GetType(JaltaRioDataGridTextColumn), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property JaltaRioTituloColuna As String
        Get
            Return CType(GetValue(JaltaRioTituloColunaProperty), String)
        End Get
        Set(value As String)
            SetValue(JaltaRioTituloColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Minimum_WidthProperty As DependencyProperty = DependencyProperty.Register("Minimum_Width", GetType(Double), GetType(JaltaRioDataGridTextColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Minimum_Width As Double
        Get
            Return CType(GetValue(Minimum_WidthProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Minimum_WidthProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Maxima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Maxima_Largura", GetType(Double), GetType(JaltaRioDataGridTextColumn), New PropertyMetadata(Double.PositiveInfinity, AddressOf Propriedade_Alterada))

    Public Property Coluna_Maxima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Maxima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Maxima_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Minima_LarguraProperty As DependencyProperty = DependencyProperty.Register("Coluna_Minima_Largura", GetType(Double), GetType(JaltaRioDataGridTextColumn), New PropertyMetadata(0R, AddressOf Propriedade_Alterada))

    Public Property Coluna_Minima_Largura As Double
        Get
            Return CType(GetValue(Coluna_Minima_LarguraProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Minima_LarguraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolTipProperty As DependencyProperty = DependencyProperty.Register("ToolTip", GetType(Object), GetType(JaltaRioDataGridTextColumn))

    Public Property ToolTip As Object
        Get
            Return GetValue(ToolTipProperty)
        End Get
        Set(value As Object)
            SetValue(ToolTipProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HiddenProperty As DependencyProperty = DependencyProperty.Register("Hidden", GetType(Boolean), GetType(JaltaRioDataGridTextColumn), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Hidden As Boolean
        Get
            Return CType(GetValue(HiddenProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HiddenProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MascaraProperty As DependencyProperty = DependencyProperty.Register("Mascara", GetType(String), GetType(JaltaRioDataGridTextColumn))

    Public Property Mascara As String
        Get
            Return CType(GetValue(MascaraProperty), String)
        End Get
        Set(value As String)
            SetValue(MascaraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellContentStringFormatProperty As DependencyProperty = DependencyProperty.Register("CellContentStringFormat", GetType(String), GetType(JaltaRioDataGridTextColumn))

    Public Property CellContentStringFormat As String
        Get
            Return CType(GetValue(CellContentStringFormatProperty), String)
        End Get
        Set(value As String)
            SetValue(CellContentStringFormatProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ContentStringFormatProperty As DependencyProperty = DependencyProperty.Register("ContentStringFormat", GetType(String), GetType(JaltaRioDataGridTextColumn))

    Public Property ContentStringFormat As String
        Get
            Return CType(GetValue(ContentStringFormatProperty), String)
        End Get
        Set(value As String)
            SetValue(ContentStringFormatProperty, value)
        End Set
    End Property


    ''' <summary>The binding of the cell under older names: they set the column's Binding.</summary>
    Public Property JaltaRioDadosColuna As BindingBase
        Get
            Return Binding
        End Get
        Set(value As BindingBase)
            Binding = value
        End Set
    End Property

    Public Property JaltaRioNomeObjeto As BindingBase
        Get
            Return Binding
        End Get
        Set(value As BindingBase)
            If Binding Is Nothing Then Binding = value
        End Set
    End Property

    Private Shared Sub Propriedade_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Coluna = DirectCast(d, JaltaRioDataGridTextColumn)
        Select Case e.Property.Name
            Case "JaltaRioTituloColuna" : Coluna.Header = e.NewValue
            Case "Minimum_Width", "Coluna_Minima_Largura" : Coluna.MinWidth = e.NewValue
            Case "Coluna_Maxima_Largura" : Coluna.MaxWidth = e.NewValue
            Case "Hidden" : Coluna.Visibility = If(CBool(e.NewValue), Visibility.Collapsed, Visibility.Visible)
        End Select
    End Sub

    Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Elemento = MyBase.GenerateElement(cell, dataItem)
        Dim Formato = If(Not String.IsNullOrEmpty(CellContentStringFormat), CellContentStringFormat, ContentStringFormat)
        Dim Ligacao = TryCast(Binding, Binding)
        If Not String.IsNullOrEmpty(Formato) AndAlso Ligacao IsNot Nothing AndAlso String.IsNullOrEmpty(Ligacao.StringFormat) Then
            BindingOperations.SetBinding(Elemento, TextBlock.TextProperty,
                                         New Binding With {.Path = Ligacao.Path, .Mode = BindingMode.OneWay, .Converter = Ligacao.Converter,
                                                           .StringFormat = If(Formato.Contains("{0"), Formato, "{0:" & Formato & "}"),
                                                           .ConverterCulture = New Globalization.CultureInfo("pt-BR")})
        End If
        If ToolTip IsNot Nothing Then Elemento.ToolTip = ToolTip
        Return Elemento
    End Function

End Class
