Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup

''' <summary>
''' The row part of JaltaRioDataGrid that makes its cells: every cell is a JaltaRioDataGridCell, so that cell styles and
''' handlers written for that type apply. Modelo_Linha is the row template holding it, laid out as WPF's own.
''' </summary>
Public Class JaltaRioDataGridCellsPresenter
    Inherits DataGridCellsPresenter

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New JaltaRioDataGridCell
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return TypeOf item Is JaltaRioDataGridCell
    End Function

    Private Const Xaml_Linha As String =
        "<ControlTemplate TargetType=""DataGridRow"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"" xmlns:x=""http://schemas.microsoft.com/winfx/2006/xaml"" " &
        "xmlns:p=""clr-namespace:System.Windows.Controls.Primitives;assembly=PresentationFramework"" xmlns:j=""clr-namespace:JaltaRioControls;assembly=JaltaRioControls"">" &
        "<Border Background=""{TemplateBinding Background}"" BorderBrush=""{TemplateBinding BorderBrush}"" BorderThickness=""{TemplateBinding BorderThickness}"" SnapsToDevicePixels=""True"">" &
        "<p:SelectiveScrollingGrid>" &
        "<p:SelectiveScrollingGrid.ColumnDefinitions><ColumnDefinition Width=""Auto""/><ColumnDefinition Width=""*""/></p:SelectiveScrollingGrid.ColumnDefinitions>" &
        "<p:SelectiveScrollingGrid.RowDefinitions><RowDefinition Height=""*""/><RowDefinition Height=""Auto""/></p:SelectiveScrollingGrid.RowDefinitions>" &
        "<j:JaltaRioDataGridCellsPresenter Grid.Column=""1"" ItemsPanel=""{TemplateBinding ItemsPanel}"" SnapsToDevicePixels=""{TemplateBinding SnapsToDevicePixels}""/>" &
        "<p:DataGridDetailsPresenter Grid.Column=""1"" Grid.Row=""1"" Visibility=""{TemplateBinding DetailsVisibility}"" " &
        "p:SelectiveScrollingGrid.SelectiveScrollingOrientation=""{Binding AreRowDetailsFrozen, ConverterParameter={x:Static SelectiveScrollingOrientation.Vertical}, Converter={x:Static DataGrid.RowDetailsScrollingConverter}, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}""/>" &
        "<p:DataGridRowHeader Grid.RowSpan=""2"" p:SelectiveScrollingGrid.SelectiveScrollingOrientation=""Vertical"" " &
        "Visibility=""{Binding HeadersVisibility, ConverterParameter={x:Static DataGridHeadersVisibility.Row}, Converter={x:Static DataGrid.HeadersVisibilityConverter}, RelativeSource={RelativeSource AncestorType={x:Type DataGrid}}}""/>" &
        "</p:SelectiveScrollingGrid></Border></ControlTemplate>"

    Private Shared _Modelo_Linha As ControlTemplate

    ''' <summary>The template of a grid row whose cells are JaltaRioDataGridCell.</summary>
    Public Shared ReadOnly Property Modelo_Linha As ControlTemplate
        Get
            If _Modelo_Linha Is Nothing Then _Modelo_Linha = DirectCast(XamlReader.Parse(Xaml_Linha), ControlTemplate)
            Return _Modelo_Linha
        End Get
    End Property

End Class
