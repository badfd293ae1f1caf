Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Controls.Primitives

''' <summary>
''' Agenda: mostra o dia escolhido em linhas de meia hora com os compromissos da lista (ItemsSource,
''' ou a Lista do DataContext) nas horas deles, ou os dias do mês. Avisa a troca de dia
''' (Alterou_Compromisso), o clique num compromisso (Clicou_Item) ou numa hora livre
''' (Clicou_Posicao_Vazia), o compromisso arrastado para outra hora (Alterou_Item) e a montagem dos
''' dias do mês (Carregou_Lista_Dias, para a tela marcar feriados e contar compromissos).
''' </summary>
Public Class JaltaRioCalendario
    Inherits ContentControl

    Public Const Altura_Linha As Double = 24

    Public Event Alterou_Compromisso(Data_Selecionada As Date)
    Public Event Alterou_Item(Item_Selecionado As Object)
    Public Event Carregou_Lista_Dias()
    Public Event Clicou_Item(Item_Selecionado As Object)
    Public Event Clicou_Posicao_Vazia(Linha As Integer, Coluna As Integer)

    Private ReadOnly _Titulo As New TextBlock With {.FontWeight = FontWeights.Bold, .VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(8, 0, 8, 0)}
    Private ReadOnly _Corpo As New ContentControl
    Private _Arrastando As FrameworkElement
    Private _Inicio_Arraste As Point
    Private _Dias As New ObservableCollection(Of JaltaRioCalendario_Dia)

    Public Sub New()
        Dim Anterior As New Button With {.Content = "<", .Width = 28}
        Dim Proximo As New Button With {.Content = ">", .Width = 28}
        Dim Vista As New Button With {.Content = "Dia / Mês", .Margin = New Thickness(8, 0, 0, 0)}
        AddHandler Anterior.Click, Sub() Avancar(-1)
        AddHandler Proximo.Click, Sub() Avancar(1)
        AddHandler Vista.Click, Sub() Template_Exibido = If(Template_Exibido = Templates_Exibicao_Calendario.Dias_Mes, Templates_Exibicao_Calendario.Calendario_XML, Templates_Exibicao_Calendario.Dias_Mes)
        Dim Barra As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(0, 0, 0, 4)}
        Barra.Children.Add(Anterior)
        Barra.Children.Add(_Titulo)
        Barra.Children.Add(Proximo)
        Barra.Children.Add(Vista)
        Dim Painel As New DockPanel
        DockPanel.SetDock(Barra, Dock.Top)
        Painel.Children.Add(Barra)
        Painel.Children.Add(_Corpo)
        Content = Painel
        SetBinding(ItemsSourceProperty, New Binding("Lista"))
        AddHandler Loaded, Sub() Montar()
    End Sub

#Region "Propriedades"

    Public Shared ReadOnly Data_SelecionadaProperty As DependencyProperty = DependencyProperty.Register("Data_Selecionada", GetType(Date), GetType(JaltaRioCalendario), New FrameworkPropertyMetadata(Date.Today, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Data_Mudou))
    Public Shared ReadOnly Template_ExibidoProperty As DependencyProperty = DependencyProperty.Register("Template_Exibido", GetType(Templates_Exibicao_Calendario), GetType(JaltaRioCalendario), New PropertyMetadata(Templates_Exibicao_Calendario.Calendario_XML, Sub(d, e) CType(d, JaltaRioCalendario).Montar()))
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(JaltaRioCalendario), New PropertyMetadata(Nothing, AddressOf Lista_Mudou))
    Public Shared ReadOnly Item_SelecionadoProperty As DependencyProperty = DependencyProperty.Register("Item_Selecionado", GetType(Object), GetType(JaltaRioCalendario), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))
    Public Shared ReadOnly Campo_InicioProperty As DependencyProperty = DependencyProperty.Register("Campo_Inicio", GetType(String), GetType(JaltaRioCalendario), New PropertyMetadata("Hora_Inicial_TimeSpan"))
    Public Shared ReadOnly Campo_FimProperty As DependencyProperty = DependencyProperty.Register("Campo_Fim", GetType(String), GetType(JaltaRioCalendario), New PropertyMetadata("Hora_Final_TimeSpan"))

    ''' <summary>O dia mostrado.</summary>
    Public Property Data_Selecionada As Date
        Get
            Return CDate(GetValue(Data_SelecionadaProperty))
        End Get
        Set(value As Date)
            SetValue(Data_SelecionadaProperty, value)
        End Set
    End Property

    Public Property Template_Exibido As Templates_Exibicao_Calendario
        Get
            Return CType(GetValue(Template_ExibidoProperty), Templates_Exibicao_Calendario)
        End Get
        Set(value As Templates_Exibicao_Calendario)
            SetValue(Template_ExibidoProperty, value)
        End Set
    End Property

    ''' <summary>Os compromissos do dia.</summary>
    Public Property ItemsSource As IEnumerable
        Get
            Return CType(GetValue(ItemsSourceProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    ''' <summary>O último compromisso clicado.</summary>
    Public Property Item_Selecionado As Object
        Get
            Return GetValue(Item_SelecionadoProperty)
        End Get
        Set(value As Object)
            SetValue(Item_SelecionadoProperty, value)
        End Set
    End Property

    ''' <summary>Propriedade (TimeSpan) com a hora inicial de cada compromisso.</summary>
    Public Property Campo_Inicio As String
        Get
            Return CStr(GetValue(Campo_InicioProperty))
        End Get
        Set(value As String)
            SetValue(Campo_InicioProperty, value)
        End Set
    End Property

    ''' <summary>Propriedade (TimeSpan) com a hora final de cada compromisso.</summary>
    Public Property Campo_Fim As String
        Get
            Return CStr(GetValue(Campo_FimProperty))
        End Get
        Set(value As String)
            SetValue(Campo_FimProperty, value)
        End Set
    End Property

    ''' <summary>Os dias da vista do mês (de domingo antes do dia 1 até completar seis semanas).</summary>
    Public ReadOnly Property Lista_Dias As ObservableCollection(Of JaltaRioCalendario_Dia)
        Get
            Return _Dias
        End Get
    End Property

#End Region

    Private Shared Sub Data_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Agenda As JaltaRioCalendario = CType(d, JaltaRioCalendario)
        Agenda.Montar()
        Agenda.Avisar_Data()
    End Sub

    Private Sub Avisar_Data()
        RaiseEvent Alterou_Compromisso(Data_Selecionada)
    End Sub

    Private Shared Sub Lista_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Agenda As JaltaRioCalendario = CType(d, JaltaRioCalendario)
        If TypeOf e.OldValue Is INotifyCollectionChanged Then RemoveHandler CType(e.OldValue, INotifyCollectionChanged).CollectionChanged, AddressOf Agenda.Colecao_Mudou
        If TypeOf e.NewValue Is INotifyCollectionChanged Then AddHandler CType(e.NewValue, INotifyCollectionChanged).CollectionChanged, AddressOf Agenda.Colecao_Mudou
        Agenda.Montar()
    End Sub

    Private Sub Colecao_Mudou(sender As Object, e As NotifyCollectionChangedEventArgs)
        If Template_Exibido = Templates_Exibicao_Calendario.Calendario_XML Then Montar()
    End Sub

    Private Sub Avancar(Passos As Integer)
        Data_Selecionada = If(Template_Exibido = Templates_Exibicao_Calendario.Dias_Mes, Data_Selecionada.AddMonths(Passos), Data_Selecionada.AddDays(Passos))
    End Sub

    ''' <summary>Remonta a vista atual.</summary>
    Public Sub Montar()
        If Template_Exibido = Templates_Exibicao_Calendario.Dias_Mes Then
            Montar_Mes()
        Else
            Montar_Dia()
        End If
    End Sub

    Private Sub Montar_Dia()
        _Titulo.Text = Data_Selecionada.ToString("D")
        Dim Grade As New Grid
        Grade.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(50)})
        Grade.ColumnDefinitions.Add(New ColumnDefinition)
        For Linha As Integer = 0 To 47
            Grade.RowDefinitions.Add(New RowDefinition With {.Height = New GridLength(Altura_Linha)})
            Dim Hora As New TextBlock With {.Text = TimeSpan.FromMinutes(Linha * 30).ToString("hh\:mm"), .Foreground = Brushes.Gray, .Margin = New Thickness(2, 0, 2, 0)}
            Grid.SetRow(Hora, Linha)
            Grade.Children.Add(Hora)
            Dim Vaga As New Border With {.Background = Brushes.Transparent, .BorderBrush = Brushes.Gainsboro, .BorderThickness = New Thickness(0, 0, 0, 1), .Tag = Linha}
            Grid.SetRow(Vaga, Linha)
            Grid.SetColumn(Vaga, 1)
            AddHandler Vaga.MouseLeftButtonUp, Sub(s, a) If _Arrastando Is Nothing Then RaiseEvent Clicou_Posicao_Vazia(CInt(CType(s, Border).Tag), 0)
            Grade.Children.Add(Vaga)
        Next
        If ItemsSource IsNot Nothing Then
            For Each Item As Object In ItemsSource
                Dim Inicio As TimeSpan = Hora_Do_Item(Item, Campo_Inicio)
                Dim Fim As TimeSpan = Hora_Do_Item(Item, Campo_Fim)
                Dim Linha_Inicial As Integer = Math.Max(0, Math.Min(47, CInt(Math.Floor(Inicio.TotalMinutes / 30))))
                Dim Linhas As Integer = Math.Max(1, CInt(Math.Ceiling((Fim - Inicio).TotalMinutes / 30)))
                Dim Cartao As New Border With {.Background = Brushes.LightSteelBlue, .BorderBrush = Brushes.SteelBlue, .BorderThickness = New Thickness(1), .Margin = New Thickness(2, 1, 2, 1), .Tag = Item, .Cursor = Cursors.Hand,
                    .Child = New TextBlock With {.Text = If(Item?.ToString(), ""), .TextTrimming = TextTrimming.CharacterEllipsis, .Margin = New Thickness(4, 0, 4, 0)}}
                Grid.SetRow(Cartao, Linha_Inicial)
                Grid.SetRowSpan(Cartao, Math.Min(Linhas, 48 - Linha_Inicial))
                Grid.SetColumn(Cartao, 1)
                AddHandler Cartao.MouseLeftButtonDown, AddressOf Cartao_Pressionado
                AddHandler Cartao.MouseLeftButtonUp, AddressOf Cartao_Solto
                Grade.Children.Add(Cartao)
            Next
        End If
        _Corpo.Content = New ScrollViewer With {.Content = Grade, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto}
    End Sub

    Private Shared Function Hora_Do_Item(Item As Object, Campo As String) As TimeSpan
        If Item Is Nothing OrElse String.IsNullOrEmpty(Campo) Then Return TimeSpan.Zero
        Dim Valor As Object = Item.GetType().GetProperty(Campo)?.GetValue(Item, Nothing)
        If TypeOf Valor Is TimeSpan Then Return CType(Valor, TimeSpan)
        If TypeOf Valor Is Date Then Return CDate(Valor).TimeOfDay
        Return TimeSpan.Zero
    End Function

    Private Sub Cartao_Pressionado(sender As Object, e As MouseButtonEventArgs)
        _Arrastando = CType(sender, FrameworkElement)
        _Inicio_Arraste = e.GetPosition(Me)
        _Arrastando.CaptureMouse()
        e.Handled = True
    End Sub

    Private Sub Cartao_Solto(sender As Object, e As MouseButtonEventArgs)
        If _Arrastando Is Nothing Then Return
        Dim Cartao As FrameworkElement = _Arrastando
        Cartao.ReleaseMouseCapture()
        _Arrastando = Nothing
        e.Handled = True
        Dim Item As Object = Cartao.Tag
        Item_Selecionado = Item
        Dim Deslocamento As Integer = CInt(Math.Round((e.GetPosition(Me).Y - _Inicio_Arraste.Y) / Altura_Linha))
        If Deslocamento = 0 Then
            RaiseEvent Clicou_Item(Item)
            Return
        End If
        Dim Meias_Horas As TimeSpan = TimeSpan.FromMinutes(30 * Deslocamento)
        For Each Campo As String In {Campo_Inicio, Campo_Fim}
            Dim Info = Item.GetType().GetProperty(Campo)
            If Info Is Nothing OrElse Not Info.CanWrite Then Continue For
            Dim Valor As Object = Info.GetValue(Item, Nothing)
            If TypeOf Valor Is TimeSpan Then Info.SetValue(Item, CType(Valor, TimeSpan).Add(Meias_Horas), Nothing)
            If TypeOf Valor Is Date Then Info.SetValue(Item, CDate(Valor).Add(Meias_Horas), Nothing)
        Next
        Montar_Dia()
        RaiseEvent Alterou_Item(Item)
    End Sub

    Private Sub Montar_Mes()
        Dim Primeiro As New Date(Data_Selecionada.Year, Data_Selecionada.Month, 1)
        _Titulo.Text = Primeiro.ToString("MMMM yyyy")
        Dim Inicio As Date = Primeiro.AddDays(-CInt(Primeiro.DayOfWeek))
        _Dias = New ObservableCollection(Of JaltaRioCalendario_Dia)
        For n As Integer = 0 To 41
            _Dias.Add(New JaltaRioCalendario_Dia With {.Informacao = Inicio.AddDays(n)})
        Next
        RaiseEvent Carregou_Lista_Dias()
        Dim Grade As New UniformGrid With {.Columns = 7, .Rows = 6}
        For Each Dia As JaltaRioCalendario_Dia In _Dias
            Dim Data As Date = CDate(Dia.Informacao)
            Dim Texto As New TextBlock With {.Text = Data.Day & If(Dia.Quantidade_Compromissos > 0, "  (" & Dia.Quantidade_Compromissos & ")", "")}
            Dim Celula As New Button With {.Content = Texto, .HorizontalContentAlignment = HorizontalAlignment.Left, .VerticalContentAlignment = VerticalAlignment.Top,
                .Opacity = If(Data.Month = Primeiro.Month, 1.0, 0.5), .Tag = Data}
            Select Case Dia.Template_Exibir
                Case "Feriado" : Celula.Background = Brushes.MistyRose
                Case "Atual" : Celula.Background = Brushes.LightSkyBlue
            End Select
            AddHandler Celula.Click, Sub(s, a)
                                         SetCurrentValue(Template_ExibidoProperty, Templates_Exibicao_Calendario.Calendario_XML)
                                         Data_Selecionada = CDate(CType(s, Button).Tag)
                                     End Sub
            Grade.Children.Add(Celula)
        Next
        _Corpo.Content = Grade
    End Sub

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
