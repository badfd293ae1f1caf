''' <summary>
''' A column of buttons, one per row: the click raises Botao_Clicado with the row's item, the column and the button,
''' and the routed JaltaRioDataGridCell.Coluna_Botao_Click that the grid or the screen can catch.
''' </summary>
Public Class JaltaRioDataGridColuna_Botao
    Inherits JaltaRioDataGridColumn

    Public Event Botao_Clicado(sender As Object, e As Botao_Clicado_EventArgs)

    Public Sub New()
        IsReadOnly = True
    End Sub

    Public Shared ReadOnly ImagemProperty As DependencyProperty = DependencyProperty.Register("Imagem", GetType(Object), GetType(JaltaRioDataGridColuna_Botao))

    Public Property Imagem As Object
        Get
            Return GetValue(ImagemProperty)
        End Get
        Set(value As Object)
            SetValue(ImagemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_IconeProperty As DependencyProperty = DependencyProperty.Register("Botao_Icone", GetType(String), GetType(JaltaRioDataGridColuna_Botao))

    Public Property Botao_Icone As String
        Get
            Return CType(GetValue(Botao_IconeProperty), String)
        End Get
        Set(value As String)
            SetValue(Botao_IconeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Botao_GrandeProperty As DependencyProperty = DependencyProperty.Register("Botao_Grande", GetType(Boolean), GetType(JaltaRioDataGridColuna_Botao))

    Public Property Botao_Grande As Boolean
        Get
            Return CType(GetValue(Botao_GrandeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Botao_GrandeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BackColor_BotaoProperty As DependencyProperty = DependencyProperty.Register("BackColor_Botao", GetType(Brush), GetType(JaltaRioDataGridColuna_Botao))

    Public Property BackColor_Botao As Brush
        Get
            Return CType(GetValue(BackColor_BotaoProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(BackColor_BotaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(Object), GetType(JaltaRioDataGridColuna_Botao))

    Public Property Estilo As Object
        Get
            Return GetValue(EstiloProperty)
        End Get
        Set(value As Object)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(JaltaRioDataGridColuna_Botao))

    Public Property Text As String
        Get
            Return CType(GetValue(TextProperty), String)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property


    Protected Overrides Function Gerar_Elemento(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Dim Botao As New Button With {.Padding = Padding}
        If TypeOf Estilo Is Style Then Botao.Style = DirectCast(Estilo, Style)
        If BackColor_Botao IsNot Nothing Then Botao.Background = BackColor_Botao

        If TypeOf Imagem Is ImageSource Then
            Botao.Content = New Image With {.Source = DirectCast(Imagem, ImageSource), .Stretch = Stretch.Uniform}
        ElseIf Imagem IsNot Nothing Then
            Botao.Content = Imagem
        ElseIf Not String.IsNullOrEmpty(Text) Then
            Botao.Content = Text
        ElseIf Binding IsNot Nothing Then
            BindingOperations.SetBinding(Botao, ContentControl.ContentProperty, Ligacao_Exibicao())
        Else
            Botao.Content = "..."
        End If
        If Botao_Grande Then Botao.MinHeight = 30

        AddHandler Botao.Click, Sub(sender As Object, e As RoutedEventArgs) Clicou(Botao)
        Return Botao
    End Function

    Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
        Return GenerateElement(cell, dataItem)
    End Function

    Private Sub Clicou(Botao As Button)
        Dim Argumentos As New Botao_Clicado_EventArgs(JaltaRioDataGridCell.Coluna_Botao_ClickEvent, Botao, Botao.DataContext, Me, Botao)
        RaiseEvent Botao_Clicado(Botao, Argumentos)
        Botao.RaiseEvent(Argumentos)
    End Sub

End Class
