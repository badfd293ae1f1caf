Imports System.Collections.ObjectModel

''' <summary>
''' Editor do layout de impressão: uma grade de linhas e colunas de caractere em que os campos
''' (JaltaRioLayoutConfiguravelItem) são soltos (Prepara_Classe + arrastar), movidos com o mouse (fora
''' do Layout_Fixo), selecionados e apagados; linhas e colunas podem ser inseridas, duplicadas e
''' excluídas, levando os campos junto; a caixa de cada linha marca as linhas que não se imprimem
''' quando vazias (Lista_Linhas_Nao_Imprimir).
''' </summary>
Public Class JaltaRioLayoutConfiguravel
    Inherits ContentControl

    Public Event SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    Public Event Criou_CheckBoxes(ByRef Lista_Linhas_Marcadas As List(Of Integer))

    Private ReadOnly _Lista As New ListBox With {.SelectionMode = SelectionMode.Single, .BorderThickness = New Thickness(0), .Background = Brushes.White}
    Private ReadOnly _Caixas As New StackPanel
    Private ReadOnly _Itens As New ObservableCollection(Of JaltaRioLayoutConfiguravelItem)
    Private ReadOnly _Checkboxes As New List(Of CheckBox)
    Private _Movendo As JaltaRioLayoutConfiguravelItem
    Private _Inicio_Movimento As Point

    Public Sub New()
        Dim Painel As New FrameworkElementFactory(GetType(Canvas))
        _Lista.ItemsPanel = New ItemsPanelTemplate(Painel)
        ScrollViewer.SetHorizontalScrollBarVisibility(_Lista, ScrollBarVisibility.Disabled)
        ScrollViewer.SetVerticalScrollBarVisibility(_Lista, ScrollBarVisibility.Disabled)
        _Lista.ItemsSource = _Itens
        _Lista.AllowDrop = True
        AddHandler _Lista.SelectionChanged, Sub(s, e) RaiseEvent SelectionChanged(Me, e)
        AddHandler _Lista.Drop, AddressOf Soltou_Campo
        AddHandler _Lista.PreviewMouseLeftButtonDown, AddressOf Mouse_Pressionado
        AddHandler _Lista.PreviewMouseMove, AddressOf Mouse_Moveu
        AddHandler _Lista.PreviewMouseLeftButtonUp, AddressOf Mouse_Solto
        AddHandler _Itens.CollectionChanged, Sub(s, e)
                                                 If e.NewItems IsNot Nothing Then
                                                     For Each Item As JaltaRioLayoutConfiguravelItem In e.NewItems
                                                         Item.Celula = Celula
                                                         Item.Posicionar()
                                                     Next
                                                 End If
                                             End Sub
        Dim Grade As New Grid
        Grade.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
        Grade.ColumnDefinitions.Add(New ColumnDefinition)
        Grid.SetColumn(_Lista, 1)
        Grade.Children.Add(_Caixas)
        Grade.Children.Add(_Lista)
        Content = New ScrollViewer With {.Content = Grade, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
        Redimensionar()
    End Sub

#Region "Propriedades"

    Public Shared ReadOnly LinhasProperty As DependencyProperty = DependencyProperty.Register("Linhas", GetType(Integer), GetType(JaltaRioLayoutConfiguravel), New PropertyMetadata(66, Sub(d, e) CType(d, JaltaRioLayoutConfiguravel).Redimensionar()))
    Public Shared ReadOnly ColunasProperty As DependencyProperty = DependencyProperty.Register("Colunas", GetType(Integer), GetType(JaltaRioLayoutConfiguravel), New PropertyMetadata(136, Sub(d, e) CType(d, JaltaRioLayoutConfiguravel).Redimensionar()))
    Public Shared ReadOnly Layout_FixoProperty As DependencyProperty = DependencyProperty.Register("Layout_Fixo", GetType(Boolean), GetType(JaltaRioLayoutConfiguravel), New PropertyMetadata(False))

    ''' <summary>Quantidade de linhas do layout.</summary>
    Public Property Linhas As Integer
        Get
            Return CInt(GetValue(LinhasProperty))
        End Get
        Set(value As Integer)
            SetValue(LinhasProperty, Math.Max(1, value))
        End Set
    End Property

    ''' <summary>Quantidade de colunas do layout.</summary>
    Public Property Colunas As Integer
        Get
            Return CInt(GetValue(ColunasProperty))
        End Get
        Set(value As Integer)
            SetValue(ColunasProperty, Math.Max(1, value))
        End Set
    End Property

    ''' <summary>Os campos não podem ser movidos com o mouse.</summary>
    Public Property Layout_Fixo As Boolean
        Get
            Return CBool(GetValue(Layout_FixoProperty))
        End Get
        Set(value As Boolean)
            SetValue(Layout_FixoProperty, value)
        End Set
    End Property

    ''' <summary>Tamanho de uma célula (uma coluna por uma linha) na tela.</summary>
    Public ReadOnly Property Celula As Size = New Size(8, 16)

    Public ReadOnly Property Lista_Itens As ObservableCollection(Of JaltaRioLayoutConfiguravelItem)
        Get
            Return _Itens
        End Get
    End Property

    Public ReadOnly Property Items As ItemCollection
        Get
            Return _Lista.Items
        End Get
    End Property

    Public Property SelectedItem As Object
        Get
            Return _Lista.SelectedItem
        End Get
        Set(value As Object)
            _Lista.SelectedItem = value
        End Set
    End Property

    ''' <summary>A caixa de cada linha (marcada: a linha não se imprime quando vazia).</summary>
    Public ReadOnly Property Lista_Checkboxes As List(Of CheckBox)
        Get
            Return _Checkboxes
        End Get
    End Property

    ''' <summary>As linhas marcadas: {número da linha (a partir de 1), se é a última linha do layout}.</summary>
    Public ReadOnly Property Lista_Linhas_Nao_Imprimir As List(Of Object())
        Get
            Dim Lista As New List(Of Object())
            For i As Integer = 0 To _Checkboxes.Count - 1
                If _Checkboxes(i).IsChecked = True Then Lista.Add(New Object() {i + 1, i = _Checkboxes.Count - 1})
            Next
            Return Lista
        End Get
    End Property

#End Region

    Private Sub Redimensionar()
        _Lista.Width = Colunas * Celula.Width
        _Lista.Height = Linhas * Celula.Height
        Dim Marcadas As New List(Of Integer)
        For i As Integer = 0 To _Checkboxes.Count - 1
            If _Checkboxes(i).IsChecked = True Then Marcadas.Add(i)
        Next
        _Checkboxes.Clear()
        _Caixas.Children.Clear()
        For i As Integer = 0 To Linhas - 1
            Dim Caixa As New CheckBox With {.Height = Celula.Height, .ToolTip = "Linha " & (i + 1) & ": não imprimir quando vazia", .VerticalContentAlignment = VerticalAlignment.Center}
            _Checkboxes.Add(Caixa)
            _Caixas.Children.Add(Caixa)
        Next
        RaiseEvent Criou_CheckBoxes(Marcadas)
        If Marcadas IsNot Nothing Then
            For Each i As Integer In Marcadas
                If i >= 0 AndAlso i < _Checkboxes.Count Then _Checkboxes(i).IsChecked = True
            Next
        End If
    End Sub

#Region "Linhas e colunas"

    ''' <summary>Insere linhas na posição; os campos daí para baixo descem.</summary>
    Public Sub Inserir_Linha(Posicao As Integer, Quantidade As Integer)
        If Quantidade <= 0 Then Return
        Posicao = Math.Max(0, Posicao)
        For Each Item In _Itens
            If Item.Linha_Inicio >= Posicao Then Item.Linha_Inicio += Quantidade
        Next
        Linhas += Quantidade
    End Sub

    ''' <summary>Insere, abaixo da linha, cópias dela com os campos que começam nela.</summary>
    Public Sub Duplicar_Linha(Linha As Integer, Quantidade As Integer)
        If Quantidade <= 0 Then Return
        Dim Da_Linha = _Itens.Where(Function(i) i.Linha_Inicio = Linha).ToList()
        Inserir_Linha(Linha + 1, Quantidade)
        For n As Integer = 1 To Quantidade
            For Each Item In Da_Linha
                Dim Copia = Item.Copiar()
                Copia.Linha_Inicio = Linha + n
                _Itens.Add(Copia)
            Next
        Next
    End Sub

    ''' <summary>Exclui a linha com os campos que começam nela; os de baixo sobem.</summary>
    Public Sub Excluir_Linha(Linha As Integer)
        For Each Item In _Itens.Where(Function(i) i.Linha_Inicio = Linha).ToList()
            _Itens.Remove(Item)
        Next
        For Each Item In _Itens
            If Item.Linha_Inicio > Linha Then Item.Linha_Inicio -= 1
        Next
        Linhas -= 1
    End Sub

    ''' <summary>Insere colunas na posição; os campos daí para a direita andam.</summary>
    Public Sub Inserir_Coluna(Posicao As Integer, Quantidade As Integer)
        If Quantidade <= 0 Then Return
        Posicao = Math.Max(0, Posicao)
        For Each Item In _Itens
            If Item.Coluna_Inicio >= Posicao Then Item.Coluna_Inicio += Quantidade
        Next
        Colunas += Quantidade
    End Sub

    ''' <summary>Exclui a coluna com os campos que começam nela; os da direita voltam uma coluna.</summary>
    Public Sub Excluir_Coluna(Coluna As Integer)
        For Each Item In _Itens.Where(Function(i) i.Coluna_Inicio = Coluna).ToList()
            _Itens.Remove(Item)
        Next
        For Each Item In _Itens
            If Item.Coluna_Inicio > Coluna Then Item.Coluna_Inicio -= 1
        Next
        Colunas -= 1
    End Sub

    ''' <summary>Tira do layout o campo selecionado.</summary>
    Public Sub Remove_Item_Selecionado()
        Dim Item As JaltaRioLayoutConfiguravelItem = TryCast(_Lista.SelectedItem, JaltaRioLayoutConfiguravelItem)
        If Item IsNot Nothing Then _Itens.Remove(Item)
    End Sub

#End Region

#Region "Arrastar campos"

    ''' <summary>
    ''' O pacote de arrastar um campo da lista de campos para o layout: o campo pronto, com texto,
    ''' tamanho em colunas e linhas, fonte, cores e rotação.
    ''' </summary>
    Public Shared Function Prepara_Classe(Texto As String, Largura As Integer, Grupo_Layout As String, Cor_Fundo As Brush, Imagem As Object,
                                          Negrito As Boolean, Italico As Boolean, Tamanho_Fonte As Double, Fonte As String, Altura As Integer,
                                          Linha_Inicio As Object, Tabela_Banco As String, Campo_Banco As String, Layout_Fixo As Boolean,
                                          Angulo As Integer, Cor_Fonte As Brush, Fonte_Invertida As Boolean, Fonte_Matricial As String) As DataObject
        Dim Item As JaltaRioLayoutConfiguravelItem
        If Imagem IsNot Nothing Then
            Item = New JaltaRioLayoutConfiguravelItem_Imagem(CStr(Imagem))
        Else
            Item = New JaltaRioLayoutConfiguravelItem
            Dim Bloco As New TextBlock With {.Text = Texto, .FontSize = If(Tamanho_Fonte > 0, Tamanho_Fonte, 10),
                .FontWeight = If(Negrito, FontWeights.Bold, FontWeights.Normal), .FontStyle = If(Italico, FontStyles.Italic, FontStyles.Normal)}
            If Not String.IsNullOrEmpty(Fonte) Then Bloco.FontFamily = New FontFamily(Fonte)
            If Angulo <> 0 Then Bloco.LayoutTransform = New RotateTransform(Angulo)
            Item.Content = Bloco
        End If
        Item.Largura = Math.Max(1, Largura)
        Item.Altura = Math.Max(1, Altura)
        If Linha_Inicio IsNot Nothing AndAlso IsNumeric(Linha_Inicio) Then Item.Linha_Inicio = CInt(Linha_Inicio)
        Item.Grupo_Layout = Grupo_Layout
        Item.Tabela_Banco = Tabela_Banco
        Item.Nome_Campo_Banco = Campo_Banco
        Item.Negrito = Negrito
        Item.Italico = Italico
        Item.Tamanho_Fonte = Tamanho_Fonte
        Item.Fonte_Real_Matricial = Fonte_Matricial
        Item.Fonte_Invertida = Fonte_Invertida
        Item.Angulo = Angulo
        If Cor_Fundo IsNot Nothing Then Item.Background = Cor_Fundo
        If Cor_Fonte IsNot Nothing Then Item.Foreground = Cor_Fonte
        Return New DataObject(GetType(JaltaRioLayoutConfiguravelItem), Item)
    End Function

    ''' <summary>Um quadro para arrastar ao layout; Corner_Radius arredonda os cantos (0 é o retângulo simples).</summary>
    Public Shared Function Prepara_Retangulo(Optional Corner_Radius As Double = 0) As DataObject
        Return Prepara_Borda(New JaltaRioLayoutConfiguravelItem_Borda With {.Corner_Radius_Borda = Corner_Radius})
    End Function

    ''' <summary>A borda que se repete a cada registro, para arrastar ao layout.</summary>
    Public Shared Function Prepara_Borda_Repeticao() As DataObject
        Return Prepara_Borda(New JaltaRioLayoutConfiguravelItem_Borda_Repeticao)
    End Function

    ''' <summary>A borda dos totais, para arrastar ao layout.</summary>
    Public Shared Function Prepara_Borda_Totalizadora() As DataObject
        Return Prepara_Borda(New JaltaRioLayoutConfiguravelItem_Borda_Totalizadora)
    End Function

    Private Shared Function Prepara_Borda(Item As JaltaRioLayoutConfiguravelItem_Borda) As DataObject
        Item.Largura = 20
        Item.Altura = 3
        Return New DataObject(GetType(JaltaRioLayoutConfiguravelItem), Item)
    End Function

    ''' <summary>A imagem do arquivo Caminho (guardada em Base64, como o layout a grava), para arrastar ao layout.</summary>
    Public Shared Function Prepara_Imagem(Caminho As String) As DataObject
        Dim Base64 As String = ""
        If Not String.IsNullOrEmpty(Caminho) AndAlso IO.File.Exists(Caminho) Then Base64 = Convert.ToBase64String(IO.File.ReadAllBytes(Caminho))
        Dim Item As New JaltaRioLayoutConfiguravelItem_Imagem(Base64) With {.Largura = 10, .Altura = 5}
        Return New DataObject(GetType(JaltaRioLayoutConfiguravelItem), Item)
    End Function

    Private Function Celula_Em(Ponto As Point) As Point
        Return New Point(Math.Max(0, Math.Min(Colunas - 1, Math.Floor(Ponto.X / Celula.Width))), Math.Max(0, Math.Min(Linhas - 1, Math.Floor(Ponto.Y / Celula.Height))))
    End Function

    Private Sub Soltou_Campo(sender As Object, e As DragEventArgs)
        Dim Item As JaltaRioLayoutConfiguravelItem = TryCast(e.Data.GetData(GetType(JaltaRioLayoutConfiguravelItem)), JaltaRioLayoutConfiguravelItem)
        If Item Is Nothing Then Return
        Dim Posicao As Point = Celula_Em(e.GetPosition(_Lista))
        Item.Coluna_Inicio = CInt(Posicao.X)
        Item.Linha_Inicio = CInt(Posicao.Y)
        _Itens.Add(Item)
        _Lista.SelectedItem = Item
        e.Handled = True
    End Sub

    Private Sub Mouse_Pressionado(sender As Object, e As MouseButtonEventArgs)
        If Layout_Fixo Then Return
        Dim Origem As DependencyObject = TryCast(e.OriginalSource, DependencyObject)
        While Origem IsNot Nothing AndAlso Not TypeOf Origem Is JaltaRioLayoutConfiguravelItem
            Origem = If(TypeOf Origem Is Visual, VisualTreeHelper.GetParent(Origem), LogicalTreeHelper.GetParent(Origem))
        End While
        _Movendo = CType(Origem, JaltaRioLayoutConfiguravelItem)
        If _Movendo IsNot Nothing Then _Inicio_Movimento = e.GetPosition(_Lista)
    End Sub

    Private Sub Mouse_Moveu(sender As Object, e As MouseEventArgs)
        If _Movendo Is Nothing OrElse e.LeftButton <> MouseButtonState.Pressed Then Return
        Dim Agora As Point = e.GetPosition(_Lista)
        Dim Colunas_Movidas As Integer = CInt(Math.Truncate((Agora.X - _Inicio_Movimento.X) / Celula.Width))
        Dim Linhas_Movidas As Integer = CInt(Math.Truncate((Agora.Y - _Inicio_Movimento.Y) / Celula.Height))
        If Colunas_Movidas = 0 AndAlso Linhas_Movidas = 0 Then Return
        _Movendo.Coluna_Inicio = Math.Max(0, Math.Min(Colunas - _Movendo.Largura, _Movendo.Coluna_Inicio + Colunas_Movidas))
        _Movendo.Linha_Inicio = Math.Max(0, Math.Min(Linhas - _Movendo.Altura, _Movendo.Linha_Inicio + Linhas_Movidas))
        _Inicio_Movimento = New Point(_Inicio_Movimento.X + Colunas_Movidas * Celula.Width, _Inicio_Movimento.Y + Linhas_Movidas * Celula.Height)
    End Sub

    Private Sub Mouse_Solto(sender As Object, e As MouseButtonEventArgs)
        _Movendo = Nothing
    End Sub

#End Region

End Class
