''' <summary>
''' The scroll viewer of a grid's template (its PART_Scroll): MyVerticalScrollBar moves it to a vertical offset, so that
''' two grids can scroll together.
''' </summary>
Public Class JaltaRioDataGridScrollViewer
    Inherits ScrollViewer

    Private ReadOnly _Barra As Barra_Vertical

    Public Sub New()
        _Barra = New Barra_Vertical(Me)
    End Sub

    Public ReadOnly Property MyVerticalScrollBar As Barra_Vertical
        Get
            Return _Barra
        End Get
    End Property

    Private Shared _Modelo_Grade As ControlTemplate

    ''' <summary>The template of a grid laid out as WPF's own, whose scroll viewer is a JaltaRioDataGridScrollViewer.</summary>
    Public Shared ReadOnly Property Modelo_Grade As ControlTemplate
        Get
            If _Modelo_Grade Is Nothing Then _Modelo_Grade = DirectCast(Markup.XamlReader.Parse(Xaml_Grade.ToString()), ControlTemplate)
            Return _Modelo_Grade
        End Get
    End Property

    Private Shared ReadOnly Xaml_Grade As XElement =
        <ControlTemplate TargetType="DataGrid" xmlns="http://schemas.microsoft.com/winfx/2006/xaml/presentation" xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml" xmlns:j="clr-namespace:JaltaRioControls;assembly=JaltaRioControls">
        <Border BorderBrush="{TemplateBinding BorderBrush}" BorderThickness="{TemplateBinding BorderThickness}" Background="{TemplateBinding Background}" Padding="{TemplateBinding Padding}" SnapsToDevicePixels="True">
        <j:JaltaRioDataGridScrollViewer x:Name="DG_ScrollViewer" Focusable="False">
        <j:JaltaRioDataGridScrollViewer.Template>
        <ControlTemplate TargetType="ScrollViewer">
        <Grid>
        <Grid.ColumnDefinitions><ColumnDefinition Width="Auto"/><ColumnDefinition Width="*"/><ColumnDefinition Width="Auto"/></Grid.ColumnDefinitions>
        <Grid.RowDefinitions><RowDefinition Height="Auto"/><RowDefinition Height="*"/><RowDefinition Height="Auto"/></Grid.RowDefinitions>
        <Button Command="{x:Static DataGrid.SelectAllCommand}" Focusable="False" Style="{DynamicResource {ComponentResourceKey ResourceId=DataGridSelectAllButtonStyle, TypeInTargetAssembly={x:Type DataGrid}}}" Visibility="{Binding HeadersVisibility, ConverterParameter={x:Static DataGridHeadersVisibility.All}, Converter={x:Static DataGrid.HeadersVisibilityConverter}, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}" Width="{Binding CellsPanelHorizontalOffset, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}"/>
        <DataGridColumnHeadersPresenter x:Name="PART_ColumnHeadersPresenter" Grid.Column="1" Visibility="{Binding HeadersVisibility, ConverterParameter={x:Static DataGridHeadersVisibility.Column}, Converter={x:Static DataGrid.HeadersVisibilityConverter}, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}"/>
        <ScrollContentPresenter x:Name="PART_ScrollContentPresenter" CanContentScroll="{TemplateBinding CanContentScroll}" Grid.ColumnSpan="2" Grid.Row="1"/>
        <j:JaltaRioScrollBar x:Name="PART_VerticalScrollBar" Grid.Column="2" Grid.Row="1" Orientation="Vertical" Maximum="{TemplateBinding ScrollableHeight}" ViewportSize="{TemplateBinding ViewportHeight}" Visibility="{TemplateBinding ComputedVerticalScrollBarVisibility}" Value="{Binding VerticalOffset, Mode=OneWay, RelativeSource={RelativeSource TemplatedParent}}"/>
        <Grid Grid.Column="1" Grid.Row="2">
        <Grid.ColumnDefinitions><ColumnDefinition Width="{Binding NonFrozenColumnsViewportHorizontalOffset, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}"/><ColumnDefinition Width="*"/></Grid.ColumnDefinitions>
        <j:JaltaRioScrollBar x:Name="PART_HorizontalScrollBar" Grid.Column="1" Orientation="Horizontal" Maximum="{TemplateBinding ScrollableWidth}" ViewportSize="{TemplateBinding ViewportWidth}" Visibility="{TemplateBinding ComputedHorizontalScrollBarVisibility}" Value="{Binding HorizontalOffset, Mode=OneWay, RelativeSource={RelativeSource TemplatedParent}}"/>
        </Grid>
        </Grid>
        </ControlTemplate>
        </j:JaltaRioDataGridScrollViewer.Template>
        <ItemsPresenter SnapsToDevicePixels="{TemplateBinding SnapsToDevicePixels}"/>
        </j:JaltaRioDataGridScrollViewer>
        </Border>
        </ControlTemplate>

    ''' <summary>The vertical bar of the viewer.</summary>
    Public Class Barra_Vertical

        Private ReadOnly Visor As ScrollViewer

        Public Sub New(Visor As ScrollViewer)
            Me.Visor = Visor
        End Sub

        Public Sub Seta_Valor_Offset_Vertical(Offset As Double)
            Visor.ScrollToVerticalOffset(Offset)
        End Sub

    End Class

End Class
