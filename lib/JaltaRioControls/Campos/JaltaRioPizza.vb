Imports System.Collections.Specialized

''' <summary>
''' Gráfico de pizza: desenha uma fatia por JaltaRioPedacoPizza de ItemsSource, proporcional ao valor
''' sobre Total (ou sobre a soma, sem Total), e a legenda de Legenda com a cor de cada fatia.
''' </summary>
Public Class JaltaRioPizza
    Inherits Control

    Private Shared ReadOnly Cores As Brush() = {Brushes.SteelBlue, Brushes.IndianRed, Brushes.SeaGreen, Brushes.Goldenrod, Brushes.MediumPurple,
        Brushes.Chocolate, Brushes.CadetBlue, Brushes.OliveDrab, Brushes.PaleVioletRed, Brushes.SlateGray}

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(JaltaRioPizza), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf Lista_Mudou))
    Public Shared ReadOnly LegendaProperty As DependencyProperty = DependencyProperty.Register("Legenda", GetType(IEnumerable), GetType(JaltaRioPizza), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf Lista_Mudou))
    Public Shared ReadOnly TotalProperty As DependencyProperty = DependencyProperty.Register("Total", GetType(Decimal), GetType(JaltaRioPizza), New FrameworkPropertyMetadata(0D, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property ItemsSource As IEnumerable
        Get
            Return CType(GetValue(ItemsSourceProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Property Legenda As IEnumerable
        Get
            Return CType(GetValue(LegendaProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(LegendaProperty, value)
        End Set
    End Property

    Public Property Total As Decimal
        Get
            Return CDec(GetValue(TotalProperty))
        End Get
        Set(value As Decimal)
            SetValue(TotalProperty, value)
        End Set
    End Property

    Private Shared Sub Lista_Mudou(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Pizza As JaltaRioPizza = CType(d, JaltaRioPizza)
        If TypeOf e.OldValue Is INotifyCollectionChanged Then RemoveHandler CType(e.OldValue, INotifyCollectionChanged).CollectionChanged, AddressOf Pizza.Colecao_Mudou
        If TypeOf e.NewValue Is INotifyCollectionChanged Then AddHandler CType(e.NewValue, INotifyCollectionChanged).CollectionChanged, AddressOf Pizza.Colecao_Mudou
    End Sub

    Private Sub Colecao_Mudou(sender As Object, e As NotifyCollectionChangedEventArgs)
        InvalidateVisual()
    End Sub

    Protected Overrides Sub OnRender(dc As DrawingContext)
        MyBase.OnRender(dc)
        If ItemsSource Is Nothing Then Return
        Dim Fatias As List(Of JaltaRioPedacoPizza) = ItemsSource.OfType(Of JaltaRioPedacoPizza).ToList()
        Dim Soma As Decimal = If(Total > 0, Total, Fatias.Sum(Function(f) f.Valor))
        If Soma <= 0 Then Return
        Dim Largura_Legenda As Double = If(Legenda Is Nothing, 0, Math.Min(ActualWidth / 2, 180))
        Dim Raio As Double = Math.Max(0, Math.Min(ActualWidth - Largura_Legenda, ActualHeight) / 2 - 4)
        Dim Centro As New Point(Raio + 4, ActualHeight / 2)
        Dim Angulo As Double = -90
        For i As Integer = 0 To Fatias.Count - 1
            Dim Abertura As Double = 360 * CDbl(Fatias(i).Valor / Soma)
            If Abertura <= 0 Then Continue For
            dc.DrawGeometry(Cores(i Mod Cores.Length), New Pen(Brushes.White, 1), Fatia(Centro, Raio, Angulo, Abertura))
            Angulo += Abertura
        Next
        If Legenda Is Nothing Then Return
        Dim Y As Double = 4
        Dim n As Integer = 0
        For Each Item As Object In Legenda
            dc.DrawRectangle(Cores(n Mod Cores.Length), Nothing, New Rect(ActualWidth - Largura_Legenda, Y + 2, 10, 10))
            Dim Texto As New FormattedText(If(Item?.ToString(), ""), Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(FontFamily, FontStyle, FontWeight, FontStretch), FontSize, If(Foreground, Brushes.Black))
            Texto.MaxTextWidth = Math.Max(1, Largura_Legenda - 14)
            Texto.MaxLineCount = 1
            dc.DrawText(Texto, New Point(ActualWidth - Largura_Legenda + 14, Y))
            Y += Math.Max(14, Texto.Height) + 2
            n += 1
        Next
    End Sub

    Private Shared Function Fatia(Centro As Point, Raio As Double, Inicio As Double, Abertura As Double) As Geometry
        If Abertura >= 359.99 Then Return New EllipseGeometry(Centro, Raio, Raio)
        Dim Ponto = Function(Graus As Double) New Point(Centro.X + Raio * Math.Cos(Graus * Math.PI / 180), Centro.Y + Raio * Math.Sin(Graus * Math.PI / 180))
        Dim Figura As New PathFigure With {.StartPoint = Centro, .IsClosed = True}
        Figura.Segments.Add(New LineSegment(Ponto(Inicio), True))
        Figura.Segments.Add(New ArcSegment(Ponto(Inicio + Abertura), New Size(Raio, Raio), 0, Abertura > 180, SweepDirection.Clockwise, True))
        Return New PathGeometry({Figura})
    End Function

    #Region "Propriedades das telas"
    ' Valores que as telas definem no XAML; os estilos e modelos do controle os leem.

    #End Region

End Class
