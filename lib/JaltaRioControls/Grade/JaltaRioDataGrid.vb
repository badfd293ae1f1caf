Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports DocumentFormat.OpenXml.Packaging

''' <summary>
''' The grid of the screens. Besides the WPF grid it raises Alterou_Ordenacao after a sort (and swaps the templates
''' of columns that highlight the sorted member), asks PreviewSelecionChanged before a selection holds, filters rows
''' by the text typed in a column header's menu, shows the totals of its numeric columns and a row counter in its
''' footer, hides and shows columns from that menu, and exports its rows to a spreadsheet or prints them.
''' </summary>
Public Class JaltaRioDataGrid
    Inherits DataGrid

    ''' <summary>The file formats of Exportar; all are written as an Open XML workbook.</summary>
    Public Enum Formato_Exportacao
        Excel
        XLS
        Excel_Xls
    End Enum

    Public Delegate Sub Alterou_OrdenacaoEventHandler(sender As Object, e As Alterou_OrdenacaoEventArgs)

    Public Shared ReadOnly Alterou_OrdenacaoEvent As RoutedEvent =
        EventManager.RegisterRoutedEvent("Alterou_Ordenacao", RoutingStrategy.Bubble, GetType(Alterou_OrdenacaoEventHandler), GetType(JaltaRioDataGrid))

    ''' <summary>Raised after the user sorted the grid by a column: the column and the member it sorts by.</summary>
    Public Custom Event Alterou_Ordenacao As Alterou_OrdenacaoEventHandler
        AddHandler(value As Alterou_OrdenacaoEventHandler)
            [AddHandler](Alterou_OrdenacaoEvent, value)
        End AddHandler
        RemoveHandler(value As Alterou_OrdenacaoEventHandler)
            [RemoveHandler](Alterou_OrdenacaoEvent, value)
        End RemoveHandler
        RaiseEvent(sender As Object, e As Alterou_OrdenacaoEventArgs)
            [RaiseEvent](e)
        End RaiseEvent
    End Event

    ''' <summary>Raised when the selection is about to change; Cancelar keeps the row selected before.</summary>
    Public Event PreviewSelecionChanged(sender As Object, e As PreviewSelectionChangedEventArgs)

    ''' <summary>Raised when the edit of a cell was committed: the row's item and the column.</summary>
    Public Event Concluiu_Edicao(Item_Selecionado As Object, Coluna As JaltaRioDataGridColumn)

    Private ReadOnly _Filtros As New Dictionary(Of DataGridColumn, String)
    Private _Rodape As Rodape_Adorno
    Private _Revertendo_Selecao As Boolean
    Private _Sincronizando As Boolean

    Public Sub New()
        MyBase.New()
        Colunas = New JaltaRioDataGridColunas
        JaltaRioColumns = New JaltaRioDataGridColunas
        AddHandler Columns.CollectionChanged, AddressOf Colunas_Da_Grade_Alteradas
        AddHandler Loaded, AddressOf Grade_Carregada
    End Sub

    Public Shared ReadOnly Somente_LeituraProperty As DependencyProperty = DependencyProperty.Register("Somente_Leitura", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Somente_Leitura As Boolean
        Get
            Return CType(GetValue(Somente_LeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Somente_LeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SomenteLeituraProperty As DependencyProperty = DependencyProperty.Register("SomenteLeitura", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property SomenteLeitura As Boolean
        Get
            Return CType(GetValue(SomenteLeituraProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SomenteLeituraProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioIsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("JaltaRioIsReadOnly", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property JaltaRioIsReadOnly As Boolean
        Get
            Return CType(GetValue(JaltaRioIsReadOnlyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioIsReadOnlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ReadOnlyProperty As DependencyProperty = DependencyProperty.Register("ReadOnly", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property [ReadOnly] As Boolean
        Get
            Return CType(GetValue(ReadOnlyProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ReadOnlyProperty, value)
        End Set
    End Property

    ''' <summary>How rows and columns appear when shown: this grid shows them at once (None), with no transition.</summary>
    Public Enum Estilo_Transicao
        None
    End Enum

    Public Shared ReadOnly ColumnTransitionStyleProperty As DependencyProperty = DependencyProperty.Register("ColumnTransitionStyle", GetType(Estilo_Transicao), GetType(JaltaRioDataGrid), New PropertyMetadata(Estilo_Transicao.None))

    Public Property ColumnTransitionStyle As Estilo_Transicao
        Get
            Return CType(GetValue(ColumnTransitionStyleProperty), Estilo_Transicao)
        End Get
        Set(value As Estilo_Transicao)
            SetValue(ColumnTransitionStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RowTransitionStyleProperty As DependencyProperty = DependencyProperty.Register("RowTransitionStyle", GetType(Estilo_Transicao), GetType(JaltaRioDataGrid), New PropertyMetadata(Estilo_Transicao.None))

    Public Property RowTransitionStyle As Estilo_Transicao
        Get
            Return CType(GetValue(RowTransitionStyleProperty), Estilo_Transicao)
        End Get
        Set(value As Estilo_Transicao)
            SetValue(RowTransitionStyleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsContextMenuEnabledProperty As DependencyProperty = DependencyProperty.Register("IsContextMenuEnabled", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True))

    ''' <summary>False: the grid's context menu does not open (the column headers' menu still does).</summary>
    Public Property IsContextMenuEnabled As Boolean
        Get
            Return CBool(GetValue(IsContextMenuEnabledProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsContextMenuEnabledProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRio_Forcar_Ignore_AutomaticProperty As DependencyProperty = DependencyProperty.Register("JaltaRio_Forcar_Ignore_Automatic", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False))

    ''' <summary>Set by the grids' styles (False in the lot register's); no part of the grid reads it.</summary>
    Public Property JaltaRio_Forcar_Ignore_Automatic As Boolean
        Get
            Return CBool(GetValue(JaltaRio_Forcar_Ignore_AutomaticProperty))
        End Get
        Set(value As Boolean)
            SetValue(JaltaRio_Forcar_Ignore_AutomaticProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnContextMenuOpening(e As ContextMenuEventArgs)
        If Not IsContextMenuEnabled Then
            e.Handled = True
            Exit Sub
        End If
        MyBase.OnContextMenuOpening(e)
    End Sub

    Public Shared ReadOnly ItensSourceProperty As DependencyProperty = DependencyProperty.Register("ItensSource", GetType(IEnumerable), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property ItensSource As IEnumerable
        Get
            Return CType(GetValue(ItensSourceProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItensSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Source_BindingProperty As DependencyProperty = DependencyProperty.Register("Source_Binding", GetType(IEnumerable), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Source_Binding As IEnumerable
        Get
            Return CType(GetValue(Source_BindingProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(Source_BindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSource_TipadoProperty As DependencyProperty = DependencyProperty.Register("ItemsSource_Tipado", GetType(IEnumerable), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property ItemsSource_Tipado As IEnumerable
        Get
            Return CType(GetValue(ItemsSource_TipadoProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsSource_TipadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_ItemProperty As DependencyProperty = DependencyProperty.Register("Selected_Item", GetType(Object), GetType(JaltaRioDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Propriedade_Alterada))

    Public Property Selected_Item As Object
        Get
            Return GetValue(Selected_ItemProperty)
        End Get
        Set(value As Object)
            SetValue(Selected_ItemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedItemBindingProperty As DependencyProperty = DependencyProperty.Register("SelectedItemBinding", GetType(Object), GetType(JaltaRioDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Propriedade_Alterada))

    Public Property SelectedItemBinding As Object
        Get
            Return GetValue(SelectedItemBindingProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemBindingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinhaProperty As DependencyProperty = DependencyProperty.Register("Linha", GetType(Object), GetType(JaltaRioDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Propriedade_Alterada))

    Public Property Linha As Object
        Get
            Return GetValue(LinhaProperty)
        End Get
        Set(value As Object)
            SetValue(LinhaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Linha_ClicadaProperty As DependencyProperty = DependencyProperty.Register("Linha_Clicada", GetType(Object), GetType(JaltaRioDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf Propriedade_Alterada))

    Public Property Linha_Clicada As Object
        Get
            Return GetValue(Linha_ClicadaProperty)
        End Get
        Set(value As Object)
            SetValue(Linha_ClicadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selected_Item_PropriedadeProperty As DependencyProperty = DependencyProperty.Register("Selected_Item_Propriedade", GetType(Object), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Selected_Item_Propriedade As Object
        Get
            Return GetValue(Selected_Item_PropriedadeProperty)
        End Get
        Set(value As Object)
            SetValue(Selected_Item_PropriedadeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly AutoCreateColumnsProperty As DependencyProperty = DependencyProperty.Register("AutoCreateColumns", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property AutoCreateColumns As Boolean
        Get
            Return CType(GetValue(AutoCreateColumnsProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(AutoCreateColumnsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Auto_ColProperty As DependencyProperty = DependencyProperty.Register("Auto_Col", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Auto_Col As Boolean
        Get
            Return CType(GetValue(Auto_ColProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Auto_ColProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Permite_AdicionarProperty As DependencyProperty = DependencyProperty.Register("Permite_Adicionar", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Permite_Adicionar As Boolean
        Get
            Return CType(GetValue(Permite_AdicionarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Permite_AdicionarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UsuarioPodeAdicionarLinhaProperty As DependencyProperty = DependencyProperty.Register("UsuarioPodeAdicionarLinha", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property UsuarioPodeAdicionarLinha As Boolean
        Get
            Return CType(GetValue(UsuarioPodeAdicionarLinhaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(UsuarioPodeAdicionarLinhaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MostraLinha_ParaNovoItemProperty As DependencyProperty = DependencyProperty.Register("MostraLinha_ParaNovoItem", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property MostraLinha_ParaNovoItem As Boolean
        Get
            Return CType(GetValue(MostraLinha_ParaNovoItemProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(MostraLinha_ParaNovoItemProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Modo_SelecaoProperty As DependencyProperty = DependencyProperty.Register("Modo_Selecao", GetType(String), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Modo_Selecao As String
        Get
            Return CType(GetValue(Modo_SelecaoProperty), String)
        End Get
        Set(value As String)
            SetValue(Modo_SelecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Linhas_AlternadasProperty As DependencyProperty = DependencyProperty.Register("Linhas_Alternadas", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Linhas_Alternadas As Boolean
        Get
            Return CType(GetValue(Linhas_AlternadasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Linhas_AlternadasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Row_Odd_BackgroundProperty As DependencyProperty = DependencyProperty.Register("Row_Odd_Background", GetType(Brush), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Row_Odd_Background As Brush
        Get
            Return CType(GetValue(Row_Odd_BackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(Row_Odd_BackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_CabecalhoProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Cabecalho", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property Mostrar_Cabecalho As Boolean
        Get
            Return CType(GetValue(Mostrar_CabecalhoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_CabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Altura_RowProperty As DependencyProperty = DependencyProperty.Register("Coluna_Altura_Row", GetType(Double), GetType(JaltaRioDataGrid), New PropertyMetadata(Double.NaN, AddressOf Propriedade_Alterada))

    Public Property Coluna_Altura_Row As Double
        Get
            Return CType(GetValue(Coluna_Altura_RowProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Altura_RowProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Coluna_Altura_HeaderProperty As DependencyProperty = DependencyProperty.Register("Coluna_Altura_Header", GetType(Double), GetType(JaltaRioDataGrid), New PropertyMetadata(Double.NaN, AddressOf Propriedade_Alterada))

    Public Property Coluna_Altura_Header As Double
        Get
            Return CType(GetValue(Coluna_Altura_HeaderProperty), Double)
        End Get
        Set(value As Double)
            SetValue(Coluna_Altura_HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CanUser_Change_ColumnsProperty As DependencyProperty = DependencyProperty.Register("CanUser_Change_Columns", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property CanUser_Change_Columns As Boolean
        Get
            Return CType(GetValue(CanUser_Change_ColumnsProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CanUser_Change_ColumnsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioOrdenarProperty As DependencyProperty = DependencyProperty.Register("JaltaRioOrdenar", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property JaltaRioOrdenar As Boolean
        Get
            Return CType(GetValue(JaltaRioOrdenarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioOrdenarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderBackgroundProperty As DependencyProperty = DependencyProperty.Register("HeaderBackground", GetType(Brush), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property HeaderBackground As Brush
        Get
            Return CType(GetValue(HeaderBackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(HeaderBackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderTextBackgroundProperty As DependencyProperty = DependencyProperty.Register("HeaderTextBackground", GetType(Brush), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property HeaderTextBackground As Brush
        Get
            Return CType(GetValue(HeaderTextBackgroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(HeaderTextBackgroundProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VisibilidadeColunasProperty As DependencyProperty = DependencyProperty.Register("VisibilidadeColunas", GetType(Visibility), GetType(JaltaRioDataGrid), New PropertyMetadata(Visibility.Visible, AddressOf Propriedade_Alterada))

    Public Property VisibilidadeColunas As Visibility
        Get
            Return CType(GetValue(VisibilidadeColunasProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(VisibilidadeColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ShowBorderProperty As DependencyProperty = DependencyProperty.Register("ShowBorder", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    Public Property ShowBorder As Boolean
        Get
            Return CType(GetValue(ShowBorderProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ShowBorderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CamposProperty As DependencyProperty = DependencyProperty.Register("Campos", GetType(String), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Campos As String
        Get
            Return CType(GetValue(CamposProperty), String)
        End Get
        Set(value As String)
            SetValue(CamposProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColunasProperty As DependencyProperty = DependencyProperty.Register("Colunas", GetType(JaltaRioDataGridColunas), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Colunas As JaltaRioDataGridColunas
        Get
            Return CType(GetValue(ColunasProperty), JaltaRioDataGridColunas)
        End Get
        Set(value As JaltaRioDataGridColunas)
            SetValue(ColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioColumnsProperty As DependencyProperty = DependencyProperty.Register("JaltaRioColumns", GetType(JaltaRioDataGridColunas), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property JaltaRioColumns As JaltaRioDataGridColunas
        Get
            Return CType(GetValue(JaltaRioColumnsProperty), JaltaRioDataGridColunas)
        End Get
        Set(value As JaltaRioDataGridColunas)
            SetValue(JaltaRioColumnsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GridViewProperty As DependencyProperty = DependencyProperty.Register("GridView", GetType(JaltaRioDataGridview), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property GridView As JaltaRioDataGridview
        Get
            Return CType(GetValue(GridViewProperty), JaltaRioDataGridview)
        End Get
        Set(value As JaltaRioDataGridview)
            SetValue(GridViewProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ViewProperty As DependencyProperty = DependencyProperty.Register("View", GetType(JaltaRioGridView), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property View As JaltaRioGridView
        Get
            Return CType(GetValue(ViewProperty), JaltaRioGridView)
        End Get
        Set(value As JaltaRioGridView)
            SetValue(ViewProperty, value)
        End Set
    End Property

    Public Shared ReadOnly GridViewMenuProperty As DependencyProperty = DependencyProperty.Register("GridViewMenu", GetType(JaltaRioDataGridview), GetType(JaltaRioDataGrid))

    Public Property GridViewMenu As JaltaRioDataGridview
        Get
            Return CType(GetValue(GridViewMenuProperty), JaltaRioDataGridview)
        End Get
        Set(value As JaltaRioDataGridview)
            SetValue(GridViewMenuProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Proporcao_ColunasProperty As DependencyProperty = DependencyProperty.Register("Proporcao_Colunas", GetType(String), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Proporcao_Colunas As String
        Get
            Return CType(GetValue(Proporcao_ColunasProperty), String)
        End Get
        Set(value As String)
            SetValue(Proporcao_ColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_ColunasProperty As DependencyProperty = DependencyProperty.Register("Numero_Colunas", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property Numero_Colunas As Integer
        Get
            Return CType(GetValue(Numero_ColunasProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_ColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Total_RodapeProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Total_Rodape", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Mostrar_Total_Rodape As Boolean
        Get
            Return CType(GetValue(Mostrar_Total_RodapeProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Total_RodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Exibe_SomarProperty As DependencyProperty = DependencyProperty.Register("Exibe_Somar", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Exibe_Somar As Boolean
        Get
            Return CType(GetValue(Exibe_SomarProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Exibe_SomarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinhaTotaisProperty As DependencyProperty = DependencyProperty.Register("LinhaTotais", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property LinhaTotais As Boolean
        Get
            Return CType(GetValue(LinhaTotaisProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(LinhaTotaisProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_Somatorio_ColunasProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Somatorio_Colunas", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Mostrar_Somatorio_Colunas As Boolean
        Get
            Return CType(GetValue(Mostrar_Somatorio_ColunasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_Somatorio_ColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly VisibilidadeColunas_TotalProperty As DependencyProperty = DependencyProperty.Register("VisibilidadeColunas_Total", GetType(Visibility), GetType(JaltaRioDataGrid), New PropertyMetadata(Visibility.Visible, AddressOf Propriedade_Alterada))

    Public Property VisibilidadeColunas_Total As Visibility
        Get
            Return CType(GetValue(VisibilidadeColunas_TotalProperty), Visibility)
        End Get
        Set(value As Visibility)
            SetValue(VisibilidadeColunas_TotalProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Mostrar_ContadorProperty As DependencyProperty = DependencyProperty.Register("Mostrar_Contador", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False, AddressOf Propriedade_Alterada))

    Public Property Mostrar_Contador As Boolean
        Get
            Return CType(GetValue(Mostrar_ContadorProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Mostrar_ContadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Texto_ContadorProperty As DependencyProperty = DependencyProperty.Register("Texto_Contador", GetType(String), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Texto_Contador As String
        Get
            Return CType(GetValue(Texto_ContadorProperty), String)
        End Get
        Set(value As String)
            SetValue(Texto_ContadorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Estilo_Rodape_DataGridProperty As DependencyProperty = DependencyProperty.Register("Estilo_Rodape_DataGrid", GetType(String), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Estilo_Rodape_DataGrid As String
        Get
            Return CType(GetValue(Estilo_Rodape_DataGridProperty), String)
        End Get
        Set(value As String)
            SetValue(Estilo_Rodape_DataGridProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Numero_Linhas_RodapeProperty As DependencyProperty = DependencyProperty.Register("Numero_Linhas_Rodape", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property Numero_Linhas_Rodape As Integer
        Get
            Return CType(GetValue(Numero_Linhas_RodapeProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Numero_Linhas_RodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Celula_RodapeProperty As DependencyProperty = DependencyProperty.Register("Celula_Rodape", GetType(Object), GetType(JaltaRioDataGrid), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Property Celula_Rodape As Object
        Get
            Return GetValue(Celula_RodapeProperty)
        End Get
        Set(value As Object)
            SetValue(Celula_RodapeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HabilitaFiltroProperty As DependencyProperty = DependencyProperty.Register("HabilitaFiltro", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True))

    Public Property HabilitaFiltro As Boolean
        Get
            Return CType(GetValue(HabilitaFiltroProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HabilitaFiltroProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsOcultarFiltrosAplicadosProperty As DependencyProperty = DependencyProperty.Register("IsOcultarFiltrosAplicados", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False))

    Public Property IsOcultarFiltrosAplicados As Boolean
        Get
            Return CType(GetValue(IsOcultarFiltrosAplicadosProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsOcultarFiltrosAplicadosProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Lista_FiltradaProperty As DependencyProperty = DependencyProperty.Register("Lista_Filtrada", GetType(Object), GetType(JaltaRioDataGrid), New PropertyMetadata(Nothing, AddressOf Propriedade_Alterada))

    Public Property Lista_Filtrada As Object
        Get
            Return GetValue(Lista_FiltradaProperty)
        End Get
        Set(value As Object)
            SetValue(Lista_FiltradaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly BuscaProperty As DependencyProperty = DependencyProperty.Register("Busca", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True))

    Public Property Busca As Boolean
        Get
            Return CType(GetValue(BuscaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(BuscaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EscolherColunasProperty As DependencyProperty = DependencyProperty.Register("EscolherColunas", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False))

    Public Property EscolherColunas As Boolean
        Get
            Return CType(GetValue(EscolherColunasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(EscolherColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColunasCustomizadasProperty As DependencyProperty = DependencyProperty.Register("ColunasCustomizadas", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False))

    Public Property ColunasCustomizadas As Boolean
        Get
            Return CType(GetValue(ColunasCustomizadasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ColunasCustomizadasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Gravar_CustomizacaoProperty As DependencyProperty = DependencyProperty.Register("Gravar_Customizacao", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Gravar_Customizacao As Boolean
        Get
            Return CType(GetValue(Gravar_CustomizacaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Gravar_CustomizacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ManterSelecaoProperty As DependencyProperty = DependencyProperty.Register("ManterSelecao", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(False))

    Public Property ManterSelecao As Boolean
        Get
            Return CType(GetValue(ManterSelecaoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ManterSelecaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Selecionar_Linha_Ao_Focar_CelulaProperty As DependencyProperty = DependencyProperty.Register("Selecionar_Linha_Ao_Focar_Celula", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True))

    Public Property Selecionar_Linha_Ao_Focar_Celula As Boolean
        Get
            Return CType(GetValue(Selecionar_Linha_Ao_Focar_CelulaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Selecionar_Linha_Ao_Focar_CelulaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CausesValidationProperty As DependencyProperty = DependencyProperty.Register("CausesValidation", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True, AddressOf Propriedade_Alterada))

    ''' <summary>False keeps the rows from showing validation errors.</summary>
    Public Property CausesValidation As Boolean
        Get
            Return CType(GetValue(CausesValidationProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(CausesValidationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nao_Mostrar_Limpar_Layout_DisponivelProperty As DependencyProperty = DependencyProperty.Register("Nao_Mostrar_Limpar_Layout_Disponivel", GetType(Boolean), GetType(JaltaRioDataGrid))

    ''' <summary>Takes "Limpar layout" (back to the columns as the screen laid them out) out of the header menu.</summary>
    Public Property Nao_Mostrar_Limpar_Layout_Disponivel As Boolean
        Get
            Return CType(GetValue(Nao_Mostrar_Limpar_Layout_DisponivelProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Nao_Mostrar_Limpar_Layout_DisponivelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemDoubleClickProperty As DependencyProperty = DependencyProperty.Register("ItemDoubleClick", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property ItemDoubleClick As Object
        Get
            Return GetValue(ItemDoubleClickProperty)
        End Get
        Set(value As Object)
            SetValue(ItemDoubleClickProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItensAgrupadosItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItensAgrupadosItemsSource", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property ItensAgrupadosItemsSource As Object
        Get
            Return GetValue(ItensAgrupadosItemsSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItensAgrupadosItemsSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioExibirLinhaGrupoProperty As DependencyProperty = DependencyProperty.Register("JaltaRioExibirLinhaGrupo", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property JaltaRioExibirLinhaGrupo As Boolean
        Get
            Return CType(GetValue(JaltaRioExibirLinhaGrupoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioExibirLinhaGrupoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Titulo_GrupoProperty As DependencyProperty = DependencyProperty.Register("Titulo_Grupo", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Titulo_Grupo As String
        Get
            Return CType(GetValue(Titulo_GrupoProperty), String)
        End Get
        Set(value As String)
            SetValue(Titulo_GrupoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Colunas_Texto_CentralizadoProperty As DependencyProperty = DependencyProperty.Register("Colunas_Texto_Centralizado", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property Colunas_Texto_Centralizado As Integer
        Get
            Return CType(GetValue(Colunas_Texto_CentralizadoProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(Colunas_Texto_CentralizadoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellColorClasseVerdeProperty As DependencyProperty = DependencyProperty.Register("CellColorClasseVerde", GetType(Brush), GetType(JaltaRioDataGrid))

    Public Property CellColorClasseVerde As Brush
        Get
            Return CType(GetValue(CellColorClasseVerdeProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(CellColorClasseVerdeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellColorClasseAmareloProperty As DependencyProperty = DependencyProperty.Register("CellColorClasseAmarelo", GetType(Brush), GetType(JaltaRioDataGrid))

    Public Property CellColorClasseAmarelo As Brush
        Get
            Return CType(GetValue(CellColorClasseAmareloProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(CellColorClasseAmareloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TeclasEspeciaisGridProperty As DependencyProperty = DependencyProperty.Register("TeclasEspeciaisGrid", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property TeclasEspeciaisGrid As Object
        Get
            Return GetValue(TeclasEspeciaisGridProperty)
        End Get
        Set(value As Object)
            SetValue(TeclasEspeciaisGridProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MensagemAoArrastar1Property As DependencyProperty = DependencyProperty.Register("MensagemAoArrastar1", GetType(String), GetType(JaltaRioDataGrid))

    Public Property MensagemAoArrastar1 As String
        Get
            Return CType(GetValue(MensagemAoArrastar1Property), String)
        End Get
        Set(value As String)
            SetValue(MensagemAoArrastar1Property, value)
        End Set
    End Property

    Public Shared ReadOnly CornerRadiusProperty As DependencyProperty = DependencyProperty.Register("CornerRadius", GetType(CornerRadius), GetType(JaltaRioDataGrid))

    Public Property CornerRadius As CornerRadius
        Get
            Return CType(GetValue(CornerRadiusProperty), CornerRadius)
        End Get
        Set(value As CornerRadius)
            SetValue(CornerRadiusProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EstiloProperty As DependencyProperty = DependencyProperty.Register("Estilo", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Estilo As String
        Get
            Return CType(GetValue(EstiloProperty), String)
        End Get
        Set(value As String)
            SetValue(EstiloProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Fonte_Do_SistemaProperty As DependencyProperty = DependencyProperty.Register("Fonte_Do_Sistema", GetType(Boolean), GetType(JaltaRioDataGrid), New PropertyMetadata(True))

    Public Property Fonte_Do_Sistema As Boolean
        Get
            Return CType(GetValue(Fonte_Do_SistemaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Fonte_Do_SistemaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ConteudoVazioProperty As DependencyProperty = DependencyProperty.Register("ConteudoVazio", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property ConteudoVazio As Object
        Get
            Return GetValue(ConteudoVazioProperty)
        End Get
        Set(value As Object)
            SetValue(ConteudoVazioProperty, value)
        End Set
    End Property

    Public Shared ReadOnly TemplateSelectorProperty As DependencyProperty = DependencyProperty.Register("TemplateSelector", GetType(DataTemplateSelector), GetType(JaltaRioDataGrid))

    Public Property TemplateSelector As DataTemplateSelector
        Get
            Return CType(GetValue(TemplateSelectorProperty), DataTemplateSelector)
        End Get
        Set(value As DataTemplateSelector)
            SetValue(TemplateSelectorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tipo_ConsultaProperty As DependencyProperty = DependencyProperty.Register("Tipo_Consulta", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Tipo_Consulta As String
        Get
            Return CType(GetValue(Tipo_ConsultaProperty), String)
        End Get
        Set(value As String)
            SetValue(Tipo_ConsultaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Visit_InfoProperty As DependencyProperty = DependencyProperty.Register("Visit_Info", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Visit_Info As String
        Get
            Return CType(GetValue(Visit_InfoProperty), String)
        End Get
        Set(value As String)
            SetValue(Visit_InfoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly EhLinhaParProperty As DependencyProperty = DependencyProperty.Register("EhLinhaPar", GetType(String), GetType(JaltaRioDataGrid))

    Public Property EhLinhaPar As String
        Get
            Return CType(GetValue(EhLinhaParProperty), String)
        End Get
        Set(value As String)
            SetValue(EhLinhaParProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CellStyle_Linha_ParProperty As DependencyProperty = DependencyProperty.Register("CellStyle_Linha_Par", GetType(Style), GetType(JaltaRioDataGrid))

    Public Property CellStyle_Linha_Par As Style
        Get
            Return CType(GetValue(CellStyle_Linha_ParProperty), Style)
        End Get
        Set(value As Style)
            SetValue(CellStyle_Linha_ParProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Delegate_OnPesquisarProperty As DependencyProperty = DependencyProperty.Register("Delegate_OnPesquisar", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Delegate_OnPesquisar As String
        Get
            Return CType(GetValue(Delegate_OnPesquisarProperty), String)
        End Get
        Set(value As String)
            SetValue(Delegate_OnPesquisarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ControladorProperty As DependencyProperty = DependencyProperty.Register("Controlador", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property Controlador As Object
        Get
            Return GetValue(ControladorProperty)
        End Get
        Set(value As Object)
            SetValue(ControladorProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaxLinesProperty As DependencyProperty = DependencyProperty.Register("MaxLines", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property MaxLines As Integer
        Get
            Return CType(GetValue(MaxLinesProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(MaxLinesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly PART_RemovidoProperty As DependencyProperty = DependencyProperty.Register("PART_Removido", GetType(Object), GetType(JaltaRioDataGrid))

    Public Property PART_Removido As Object
        Get
            Return GetValue(PART_RemovidoProperty)
        End Get
        Set(value As Object)
            SetValue(PART_RemovidoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Adicionar_Item_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Adicionar_Item_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Adicionar_Item_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Adicionar_Item_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Adicionar_Item_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Criar_BackUp_Itens_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Criar_BackUp_Itens_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Criar_BackUp_Itens_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Criar_BackUp_Itens_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Criar_BackUp_Itens_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Carregar_BackUp_Itens_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Carregar_BackUp_Itens_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Carregar_BackUp_Itens_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Carregar_BackUp_Itens_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Carregar_BackUp_Itens_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Excluir_Itens_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Excluir_Itens_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Excluir_Itens_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Excluir_Itens_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Excluir_Itens_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Flutuante_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Flutuante_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Flutuante_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Flutuante_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Flutuante_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Toolbar_Ajuda_VisibleProperty As DependencyProperty = DependencyProperty.Register("Toolbar_Ajuda_Visible", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Toolbar_Ajuda_Visible As Boolean
        Get
            Return CType(GetValue(Toolbar_Ajuda_VisibleProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Toolbar_Ajuda_VisibleProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ColunaIndexSelecionadaProperty As DependencyProperty = DependencyProperty.Register("ColunaIndexSelecionada", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property ColunaIndexSelecionada As Integer
        Get
            Return CType(GetValue(ColunaIndexSelecionadaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ColunaIndexSelecionadaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly UniqueIdProperty As DependencyProperty = DependencyProperty.Register("UniqueId", GetType(String), GetType(JaltaRioDataGrid))

    Public Property UniqueId As String
        Get
            Return CType(GetValue(UniqueIdProperty), String)
        End Get
        Set(value As String)
            SetValue(UniqueIdProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SourceTemplateNameProperty As DependencyProperty = DependencyProperty.Register("SourceTemplateName", GetType(String), GetType(JaltaRioDataGrid))

    Public Property SourceTemplateName As String
        Get
            Return CType(GetValue(SourceTemplateNameProperty), String)
        End Get
        Set(value As String)
            SetValue(SourceTemplateNameProperty, value)
        End Set
    End Property

    Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Caption As String
        Get
            Return CType(GetValue(CaptionProperty), String)
        End Get
        Set(value As String)
            SetValue(CaptionProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ClassesGenericProperty As DependencyProperty = DependencyProperty.Register("ClassesGeneric", GetType(String), GetType(JaltaRioDataGrid))

    Public Property ClassesGeneric As String
        Get
            Return CType(GetValue(ClassesGenericProperty), String)
        End Get
        Set(value As String)
            SetValue(ClassesGenericProperty, value)
        End Set
    End Property

    Public Shared ReadOnly RenomearColunasCabecalhoProperty As DependencyProperty = DependencyProperty.Register("RenomearColunasCabecalho", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property RenomearColunasCabecalho As Boolean
        Get
            Return CType(GetValue(RenomearColunasCabecalhoProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(RenomearColunasCabecalhoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SalvarLarguraAlturaColunaLinhaProperty As DependencyProperty = DependencyProperty.Register("SalvarLarguraAlturaColunaLinha", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property SalvarLarguraAlturaColunaLinha As Boolean
        Get
            Return CType(GetValue(SalvarLarguraAlturaColunaLinhaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SalvarLarguraAlturaColunaLinhaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SalvarOrdemColunasProperty As DependencyProperty = DependencyProperty.Register("SalvarOrdemColunas", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property SalvarOrdemColunas As Boolean
        Get
            Return CType(GetValue(SalvarOrdemColunasProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(SalvarOrdemColunasProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SequenciaProperty As DependencyProperty = DependencyProperty.Register("Sequencia", GetType(Integer), GetType(JaltaRioDataGrid), New PropertyMetadata(0))

    Public Property Sequencia As Integer
        Get
            Return CType(GetValue(SequenciaProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(SequenciaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ManualProperty As DependencyProperty = DependencyProperty.Register("Manual", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Manual As Boolean
        Get
            Return CType(GetValue(ManualProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(ManualProperty, value)
        End Set
    End Property

    Public Shared ReadOnly JaltaRioDadosColunaProperty As DependencyProperty = DependencyProperty.Register("JaltaRioDadosColuna", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property JaltaRioDadosColuna As Boolean
        Get
            Return CType(GetValue(JaltaRioDadosColunaProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(JaltaRioDadosColunaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HighlightRowOnMouseOverProperty As DependencyProperty = DependencyProperty.Register("HighlightRowOnMouseOver", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property HighlightRowOnMouseOver As Boolean
        Get
            Return CType(GetValue(HighlightRowOnMouseOverProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HighlightRowOnMouseOverProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ScrollingOrientationProperty As DependencyProperty = DependencyProperty.Register("ScrollingOrientation", GetType(String), GetType(JaltaRioDataGrid))

    Public Property ScrollingOrientation As String
        Get
            Return CType(GetValue(ScrollingOrientationProperty), String)
        End Get
        Set(value As String)
            SetValue(ScrollingOrientationProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Descricao_Suspensa_TabelaProperty As DependencyProperty = DependencyProperty.Register("Descricao_Suspensa_Tabela", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Descricao_Suspensa_Tabela As String
        Get
            Return CType(GetValue(Descricao_Suspensa_TabelaProperty), String)
        End Get
        Set(value As String)
            SetValue(Descricao_Suspensa_TabelaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HoraUtcProperty As DependencyProperty = DependencyProperty.Register("HoraUtc", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property HoraUtc As Boolean
        Get
            Return CType(GetValue(HoraUtcProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(HoraUtcProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IdentificacaoProperty As DependencyProperty = DependencyProperty.Register("Identificacao", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Identificacao As String
        Get
            Return CType(GetValue(IdentificacaoProperty), String)
        End Get
        Set(value As String)
            SetValue(IdentificacaoProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Nome_Padrao_Tabela_ISProperty As DependencyProperty = DependencyProperty.Register("Nome_Padrao_Tabela_IS", GetType(Boolean), GetType(JaltaRioDataGrid))

    Public Property Nome_Padrao_Tabela_IS As Boolean
        Get
            Return CType(GetValue(Nome_Padrao_Tabela_ISProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(Nome_Padrao_Tabela_ISProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Tag1Property As DependencyProperty = DependencyProperty.Register("Tag1", GetType(String), GetType(JaltaRioDataGrid))

    Public Property Tag1 As String
        Get
            Return CType(GetValue(Tag1Property), String)
        End Get
        Set(value As String)
            SetValue(Tag1Property, value)
        End Set
    End Property

    Public Shared ReadOnly ValorObjetoProperty As DependencyProperty = DependencyProperty.Register("ValorObjeto", GetType(String), GetType(JaltaRioDataGrid))

    Public Property ValorObjeto As String
        Get
            Return CType(GetValue(ValorObjetoProperty), String)
        End Get
        Set(value As String)
            SetValue(ValorObjetoProperty, value)
        End Set
    End Property


#Region "Properties set under other names"

    Private Shared Sub Propriedade_Alterada(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, JaltaRioDataGrid).Aplicar(e.Property.Name, e.NewValue)
    End Sub

    Private Sub Aplicar(Nome As String, Valor As Object)
        Select Case Nome
            Case "Somente_Leitura", "SomenteLeitura", "JaltaRioIsReadOnly", "ReadOnly"
                IsReadOnly = CBool(Valor)
            Case "ItensSource", "Source_Binding", "ItemsSource_Tipado", "Lista_Filtrada"
                ItemsSource = TryCast(Valor, IEnumerable)
            Case "Selected_Item", "SelectedItemBinding", "Linha", "Linha_Clicada", "Selected_Item_Propriedade"
                If Not _Sincronizando Then SelectedItem = Valor
            Case "AutoCreateColumns", "Auto_Col"
                AutoGenerateColumns = CBool(Valor)
            Case "Permite_Adicionar", "UsuarioPodeAdicionarLinha", "MostraLinha_ParaNovoItem"
                CanUserAddRows = CBool(Valor)
            Case "Modo_Selecao"
                SelectionMode = If(If(CStr(Valor), "").StartsWith("Multipl", StringComparison.OrdinalIgnoreCase), DataGridSelectionMode.Extended, DataGridSelectionMode.Single)
            Case "Linhas_Alternadas"
                AlternationCount = If(CBool(Valor), 2, 0)
            Case "Row_Odd_Background"
                AlternatingRowBackground = Valor
                If AlternationCount < 2 Then AlternationCount = 2
            Case "Mostrar_Cabecalho", "VisibilidadeColunas"
                Dim Mostrar = If(TypeOf Valor Is Boolean, CBool(Valor), CType(Valor, Visibility) = Visibility.Visible)
                HeadersVisibility = If(Mostrar, HeadersVisibility Or DataGridHeadersVisibility.Column, HeadersVisibility And Not DataGridHeadersVisibility.Column)
            Case "Coluna_Altura_Row"
                RowHeight = Valor
            Case "Coluna_Altura_Header"
                ColumnHeaderHeight = Valor
            Case "CanUser_Change_Columns"
                CanUserReorderColumns = CBool(Valor)
                CanUserResizeColumns = CBool(Valor)
            Case "CausesValidation"
                If Not CBool(Valor) Then RowValidationErrorTemplate = New ControlTemplate
            Case "JaltaRioOrdenar"
                CanUserSortColumns = CBool(Valor)
            Case "ShowBorder"
                If Not CBool(Valor) Then BorderThickness = New Thickness(0)
            Case "HeaderBackground", "HeaderTextBackground"
                Dim Estilo As New Style(GetType(DataGridColumnHeader), ColumnHeaderStyle)
                If HeaderBackground IsNot Nothing Then Estilo.Setters.Add(New Setter(BackgroundProperty, HeaderBackground))
                If HeaderTextBackground IsNot Nothing Then Estilo.Setters.Add(New Setter(ForegroundProperty, HeaderTextBackground))
                ColumnHeaderStyle = Estilo
            Case "Campos"
                Adicionar_Colunas(JaltaRioDataGridColunas.Ler_Texto(CStr(Valor)))
            Case "Colunas", "JaltaRioColumns"
                Dim Nova = TryCast(Valor, JaltaRioDataGridColunas)
                If Nova IsNot Nothing Then
                    Adicionar_Colunas(Nova)
                    AddHandler Nova.CollectionChanged, AddressOf Colunas_Adicionadas
                End If
            Case "GridView"
                If Valor IsNot Nothing Then
                    Columns.Clear()
                    Adicionar_Colunas(DirectCast(Valor, JaltaRioDataGridview))
                End If
            Case "View"
                If Valor IsNot Nothing Then
                    Columns.Clear()
                    Adicionar_Colunas(DirectCast(Valor, JaltaRioGridView).Colunas_Da_Grade())
                End If
            Case "Proporcao_Colunas"
                Aplicar_Proporcoes()
            Case "Estilo_Rodape_DataGrid"
                If String.Equals(CStr(Valor), "Apenas_Contador", StringComparison.OrdinalIgnoreCase) Then Mostrar_Contador = True
            Case "Mostrar_Total_Rodape", "Exibe_Somar", "LinhaTotais", "Mostrar_Somatorio_Colunas", "VisibilidadeColunas_Total", "Mostrar_Contador", "Texto_Contador"
                Atualizar_Rodape()
        End Select
    End Sub

    ''' <summary>The same grid, for the options set through it.</summary>
    Public ReadOnly Property Options As JaltaRioDataGrid
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The selected rows.</summary>
    Public ReadOnly Property Itens_Selecionados As IList
        Get
            Return SelectedItems
        End Get
    End Property

    ''' <summary>The scroll viewer of the grid's template.</summary>
    Public ReadOnly Property PART_Scroll As JaltaRioDataGridScrollViewer
        Get
            Return TryCast(Procurar_Descendente(Of ScrollViewer)(Me), JaltaRioDataGridScrollViewer)
        End Get
    End Property

#End Region

#Region "Columns"

    Private Sub Adicionar_Colunas(Novas As IEnumerable(Of DataGridColumn))
        If Novas Is Nothing Then Exit Sub
        For Each Coluna In Novas.ToList()
            If Not Columns.Contains(Coluna) Then Columns.Add(Coluna)
        Next
    End Sub

    Private Sub Colunas_Adicionadas(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.NewItems IsNot Nothing Then Adicionar_Colunas(e.NewItems.Cast(Of DataGridColumn))
    End Sub

    Private Sub Colunas_Da_Grade_Alteradas(sender As Object, e As NotifyCollectionChangedEventArgs)
        If e.NewItems Is Nothing Then Exit Sub
        For Each Coluna In e.NewItems.OfType(Of DataGridColumn)()
            Preparar_Coluna(Coluna)
        Next
    End Sub

    Private Sub Preparar_Coluna(Coluna As DataGridColumn)
        Coluna.HeaderStyle = Estilo_Do_Cabecalho(Coluna.HeaderStyle)
        If TypeOf Coluna Is JaltaRioDataGridColumn Then DirectCast(Coluna, JaltaRioDataGridColumn).Ao_Entrar_Na_Grade(Me)
    End Sub

    ''' <summary>
    ''' A header style written for JaltaRioDataGridColumnHeader is given to the grid's headers with the same setters and
    ''' triggers, since a style only applies to the type it names or to types derived from it.
    ''' </summary>
    Private Shared Function Estilo_Do_Cabecalho(Estilo As Style) As Style
        If Estilo Is Nothing OrElse Estilo.TargetType Is Nothing OrElse Not GetType(JaltaRioDataGridColumnHeader).IsAssignableFrom(Estilo.TargetType) Then Return Estilo
        Dim Base = Estilo.BasedOn
        If Base IsNot Nothing AndAlso Base.TargetType IsNot Nothing AndAlso Not Base.TargetType.IsAssignableFrom(GetType(DataGridColumnHeader)) Then Base = Estilo_Do_Cabecalho(Base)
        Dim Convertido As New Style(GetType(DataGridColumnHeader), Base) With {.Resources = Estilo.Resources}
        For Each Ajuste In Estilo.Setters
            Convertido.Setters.Add(Ajuste)
        Next
        For Each Gatilho In Estilo.Triggers
            Convertido.Triggers.Add(Gatilho)
        Next
        Return Convertido
    End Function

    Private _Layout_Inicial As Dictionary(Of DataGridColumn, Visibility)

    Private Sub Grade_Carregada(sender As Object, e As RoutedEventArgs)
        For Each Coluna In Columns
            Preparar_Coluna(Coluna)
        Next
        If _Layout_Inicial Is Nothing Then _Layout_Inicial = Columns.ToDictionary(Function(C) C, Function(C) C.Visibility)
        Aplicar_Proporcoes()
        Atualizar_Rodape()
    End Sub

    ''' <summary>Proporcao_Colunas gives the columns their widths in order ("0.1*,1.5*,1*").</summary>
    Private Sub Aplicar_Proporcoes()
        If String.IsNullOrWhiteSpace(Proporcao_Colunas) Then Exit Sub
        Dim Larguras = Proporcao_Colunas.Split(","c)
        For Indice = 0 To Math.Min(Larguras.Length, Columns.Count) - 1
            If Larguras(Indice).Trim <> "" Then Columns(Indice).Width = JaltaRioDataGridColumn.Ler_Largura(Larguras(Indice))
        Next
    End Sub

    Private Shared Function Cabecalho_Texto(Coluna As DataGridColumn) As String
        Dim Texto = JaltaRioDataGridInformacoes_Exportacao_Impressao.GetCabecalho(Coluna)
        If Not String.IsNullOrEmpty(Texto) Then Return Texto
        If TypeOf Coluna.Header Is TextBlock Then Return DirectCast(Coluna.Header, TextBlock).Text
        If TypeOf Coluna.Header Is ContentControl Then Return Convert.ToString(DirectCast(Coluna.Header, ContentControl).Content)
        Return Convert.ToString(Coluna.Header)
    End Function

    ''' <summary>The member of the row a column shows: the one set for the export, its binding's path, or the one it sorts by.</summary>
    Private Shared Function Caminho_Coluna(Coluna As DataGridColumn) As String
        Dim Caminho = JaltaRioDataGridInformacoes_Exportacao_Impressao.GetPropriedade_Exportacao(Coluna)
        If Not String.IsNullOrEmpty(Caminho) Then Return Caminho
        If TypeOf Coluna Is JaltaRioDataGridColumn Then Return DirectCast(Coluna, JaltaRioDataGridColumn).Caminho_Valor
        Dim Ligada = TryCast(TryCast(Coluna, DataGridBoundColumn)?.Binding, Binding)
        If Ligada IsNot Nothing AndAlso Ligada.Path IsNot Nothing AndAlso Ligada.Path.Path <> "" Then Return Ligada.Path.Path
        Return Coluna.SortMemberPath
    End Function

    Private Shared Function Formato_Coluna(Coluna As DataGridColumn) As String
        Dim Ligada = TryCast(TryCast(Coluna, DataGridBoundColumn)?.Binding, Binding)
        If Ligada IsNot Nothing AndAlso Not String.IsNullOrEmpty(Ligada.StringFormat) Then Return Ligada.StringFormat
        If TypeOf Coluna Is JaltaRioDataGridColumn Then Return DirectCast(Coluna, JaltaRioDataGridColumn).Formato()
        Return Nothing
    End Function

    ''' <summary>The columns exported and printed: the visible ones that show a member of the row, in the order shown.</summary>
    Private Function Colunas_Dados() As List(Of DataGridColumn)
        Return (From Coluna In Columns
                Where Coluna.Visibility = Visibility.Visible AndAlso Not TypeOf Coluna Is JaltaRioDataGridColuna_Botao AndAlso Not String.IsNullOrEmpty(Caminho_Coluna(Coluna))
                Order By Coluna.DisplayIndex).ToList()
    End Function

#End Region

#Region "Sorting, selection, editing"

    ''' <summary>A grid without a template of the screen's own takes the one whose scroll viewer is its PART_Scroll.</summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        Select Case DependencyPropertyHelper.GetValueSource(Me, TemplateProperty).BaseValueSource
            Case BaseValueSource.Default, BaseValueSource.DefaultStyle, BaseValueSource.DefaultStyleTrigger
                Template = JaltaRioDataGridScrollViewer.Modelo_Grade
        End Select
    End Sub

    ''' <summary>Rows without a template of the screen's own get the one whose cells are JaltaRioDataGridCell.</summary>
    Protected Overrides Sub PrepareContainerForItemOverride(element As DependencyObject, item As Object)
        MyBase.PrepareContainerForItemOverride(element, item)
        Dim Linha = TryCast(element, DataGridRow)
        If Linha Is Nothing Then Exit Sub
        Select Case DependencyPropertyHelper.GetValueSource(Linha, Control.TemplateProperty).BaseValueSource
            Case BaseValueSource.Default, BaseValueSource.DefaultStyle, BaseValueSource.DefaultStyleTrigger
                Linha.Template = JaltaRioDataGridCellsPresenter.Modelo_Linha
        End Select
    End Sub

    ''' <summary>After the sort, columns with a template per sort state take theirs, and Alterou_Ordenacao is raised.</summary>
    Protected Overrides Sub OnSorting(eventArgs As DataGridSortingEventArgs)
        MyBase.OnSorting(eventArgs)
        For Each Coluna In Columns.OfType(Of JaltaRioDataGridColumn)()
            Dim Chave = If(Coluna Is eventArgs.Column, Coluna.Template_Ordenar, Coluna.Template_Sem_Ordenacao)
            If Not String.IsNullOrEmpty(Chave) Then
                Dim Modelo = TryCast(TryFindResource(Chave), DataTemplate)
                If Modelo IsNot Nothing Then Coluna.CellTemplate = Modelo
            End If
        Next
        [RaiseEvent](New Alterou_OrdenacaoEventArgs(Alterou_OrdenacaoEvent, Me, eventArgs.Column, eventArgs.Column.SortMemberPath))
    End Sub

    Private _Previa_Aceita As Object

    ''' <summary>A click on another row asks PreviewSelecionChanged before the row is selected; Cancelar keeps the click from selecting it.</summary>
    Protected Overrides Sub OnPreviewMouseLeftButtonDown(e As MouseButtonEventArgs)
        Dim Linha = Procurar_Ascendente(Of DataGridRow)(TryCast(e.OriginalSource, DependencyObject))
        If Linha IsNot Nothing AndAlso Linha.Item IsNot CollectionView.NewItemPlaceholder AndAlso Not Object.Equals(Linha.Item, SelectedItem) Then
            Dim Pergunta As New PreviewSelectionChangedEventArgs With {.Nova_Selecao = Linha.Item}
            RaiseEvent PreviewSelecionChanged(Me, Pergunta)
            If Pergunta.Cancelar Then
                e.Handled = True
                Exit Sub
            End If
            _Previa_Aceita = Linha.Item
        End If
        MyBase.OnPreviewMouseLeftButtonDown(e)
    End Sub

    ''' <summary>
    ''' A selection the user makes from the keyboard is asked too, once made; Cancelar brings back the row selected before.
    ''' The rows selected by the program are not asked.
    ''' </summary>
    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        If Not _Revertendo_Selecao AndAlso e.AddedItems.Count > 0 AndAlso IsKeyboardFocusWithin AndAlso Not Object.Equals(e.AddedItems(0), _Previa_Aceita) Then
            Dim Pergunta As New PreviewSelectionChangedEventArgs With {.Nova_Selecao = e.AddedItems(0)}
            RaiseEvent PreviewSelecionChanged(Me, Pergunta)
            If Pergunta.Cancelar Then
                MyBase.OnSelectionChanged(e)
                _Revertendo_Selecao = True
                Try
                    SelectedItem = If(e.RemovedItems.Count > 0, e.RemovedItems(0), Nothing)
                Finally
                    _Revertendo_Selecao = False
                End Try
                Exit Sub
            End If
        End If
        _Previa_Aceita = Nothing

        MyBase.OnSelectionChanged(e)

        _Sincronizando = True
        Try
            Selected_Item = SelectedItem
            SelectedItemBinding = SelectedItem
            Linha = SelectedItem
            Linha_Clicada = SelectedItem
        Finally
            _Sincronizando = False
        End Try
    End Sub

    ''' <summary>With ManterSelecao the row selected before a new list stays selected when the new list holds it.</summary>
    Protected Overrides Sub OnItemsSourceChanged(oldValue As IEnumerable, newValue As IEnumerable)
        Dim Anterior = SelectedItem
        MyBase.OnItemsSourceChanged(oldValue, newValue)
        _Filtros.Clear()
        _Filtro_Da_Grade = Nothing
        _Filtro_Da_Tela = Nothing
        If ManterSelecao AndAlso Anterior IsNot Nothing AndAlso newValue IsNot Nothing AndAlso newValue.Cast(Of Object).Contains(Anterior) Then SelectedItem = Anterior
        Atualizar_Rodape()
    End Sub

    Protected Overrides Sub OnItemsChanged(e As NotifyCollectionChangedEventArgs)
        MyBase.OnItemsChanged(e)
        Atualizar_Rodape()
    End Sub

    Protected Overrides Sub OnCellEditEnding(e As DataGridCellEditEndingEventArgs)
        MyBase.OnCellEditEnding(e)
        If e.Cancel OrElse e.EditAction <> DataGridEditAction.Commit Then Exit Sub
        Dim Item = e.Row.Item
        Dim Coluna = TryCast(e.Column, JaltaRioDataGridColumn)
        Dispatcher.BeginInvoke(Sub()
                                   RaiseEvent Concluiu_Edicao(Item, Coluna)
                                   Atualizar_Rodape()
                               End Sub, Threading.DispatcherPriority.Background)
    End Sub

    ''' <summary>A command given in ItemDoubleClick or in a column's Coluna_Dupla_Click runs with the row's item.</summary>
    Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim Celula = Procurar_Ascendente(Of DataGridCell)(TryCast(e.OriginalSource, DependencyObject))
        If Celula Is Nothing Then Exit Sub
        Dim Coluna = TryCast(Celula.Column, JaltaRioDataGridColumn)
        Executar(If(Coluna IsNot Nothing, Coluna.Coluna_Dupla_Click, Nothing), Celula.DataContext)
        Executar(ItemDoubleClick, Celula.DataContext)
    End Sub

    Protected Overrides Sub OnPreviewMouseLeftButtonUp(e As MouseButtonEventArgs)
        MyBase.OnPreviewMouseLeftButtonUp(e)
        Dim Celula = Procurar_Ascendente(Of DataGridCell)(TryCast(e.OriginalSource, DependencyObject))
        Dim Coluna = TryCast(Celula?.Column, JaltaRioDataGridColumn)
        If Coluna IsNot Nothing Then Executar(Coluna.Coluna_Click, Celula.DataContext)
    End Sub

    Private Shared Sub Executar(Comando As Object, Item As Object)
        Dim Executavel = TryCast(Comando, ICommand)
        If Executavel IsNot Nothing AndAlso Executavel.CanExecute(Item) Then Executavel.Execute(Item)
    End Sub

    ''' <summary>Removes every grouping of the rows.</summary>
    Public Sub Desagrupar_Tudo()
        Items.GroupDescriptions.Clear()
    End Sub

#End Region

#Region "Header menu: filters and columns shown"

    ''' <summary>The right button on a column header opens its menu: a filter for the column and the columns to show.</summary>
    Protected Overrides Sub OnPreviewMouseRightButtonUp(e As MouseButtonEventArgs)
        MyBase.OnPreviewMouseRightButtonUp(e)
        Dim Cabecalho = Procurar_Ascendente(Of DataGridColumnHeader)(TryCast(e.OriginalSource, DependencyObject))
        If Cabecalho Is Nothing OrElse Cabecalho.Column Is Nothing Then Exit Sub

        Dim Menu = Menu_Cabecalho(Cabecalho.Column)
        If Menu.Items.Count = 0 Then Exit Sub
        Menu.PlacementTarget = Cabecalho
        Menu.IsOpen = True
        e.Handled = True
    End Sub

    Private Function Menu_Cabecalho(Coluna As DataGridColumn) As ContextMenu
        Dim Menu As New ContextMenu
        Dim Propria = TryCast(Coluna, JaltaRioDataGridColumn)

        If HabilitaFiltro AndAlso Items.CanFilter AndAlso (Propria Is Nothing OrElse Propria.TemFiltro) AndAlso Caminho_Filtro(Coluna) <> "" Then
            Dim Texto_Atual As String = Nothing
            _Filtros.TryGetValue(Coluna, Texto_Atual)
            Dim Caixa As New TextBox With {.MinWidth = 150, .Text = Texto_Atual}
            AddHandler Caixa.TextChanged, Sub() Filtrar(Coluna, Caixa.Text)
            Menu.Items.Add(New MenuItem With {.Header = Caixa, .StaysOpenOnClick = True})
            AddHandler Menu.Opened, Sub() Caixa.Focus()
            If _Filtros.Count > 0 Then
                Dim Limpar As New MenuItem With {.Header = "Limpar filtros"}
                AddHandler Limpar.Click, Sub() Limpar_Filtros()
                Menu.Items.Add(Limpar)
            End If
        End If

        Dim Escolha As IEnumerable(Of DataGridColumn) = If(GridViewMenu, If(EscolherColunas OrElse ColunasCustomizadas, Columns, Nothing))
        If Escolha IsNot Nothing Then
            If Menu.Items.Count > 0 Then Menu.Items.Add(New Separator)
            For Each Opcao In Escolha.ToList()
                Dim Alvo = Columns.FirstOrDefault(Function(C) Object.Equals(Cabecalho_Texto(C), Cabecalho_Texto(Opcao)))
                If Alvo Is Nothing Then Continue For
                Dim Bloqueada = TypeOf Alvo Is JaltaRioDataGridColumn AndAlso (DirectCast(Alvo, JaltaRioDataGridColumn).Coluna_Bloqueada_Para_Ocultacao OrElse DirectCast(Alvo, JaltaRioDataGridColumn).Coluna_Bloqueada)
                Dim Item As New MenuItem With {.Header = Cabecalho_Texto(Alvo), .IsCheckable = True, .IsChecked = Alvo.Visibility = Visibility.Visible,
                                               .IsEnabled = Not Bloqueada, .StaysOpenOnClick = True}
                AddHandler Item.Click, Sub() Alvo.Visibility = If(Item.IsChecked, Visibility.Visible, Visibility.Collapsed)
                Menu.Items.Add(Item)
            Next
        End If
        If Not Nao_Mostrar_Limpar_Layout_Disponivel AndAlso _Layout_Inicial IsNot Nothing AndAlso (Escolha IsNot Nothing OrElse CanUserReorderColumns) Then
            If Menu.Items.Count > 0 Then Menu.Items.Add(New Separator)
            Dim Limpar_Layout As New MenuItem With {.Header = "Limpar layout"}
            AddHandler Limpar_Layout.Click, Sub() Restaurar_Layout()
            Menu.Items.Add(Limpar_Layout)
        End If
        Return Menu
    End Function

    ''' <summary>The columns shown and their order go back to those the screen laid out.</summary>
    Private Sub Restaurar_Layout()
        For Indice = 0 To Columns.Count - 1
            Dim Coluna = Columns(Indice)
            Coluna.DisplayIndex = Indice
            Dim Inicial As Visibility
            If _Layout_Inicial.TryGetValue(Coluna, Inicial) Then Coluna.Visibility = Inicial
        Next
    End Sub

    Private Shared Function Caminho_Filtro(Coluna As DataGridColumn) As String
        Dim Propria = TryCast(Coluna, JaltaRioDataGridColumn)
        If Propria IsNot Nothing AndAlso Not String.IsNullOrEmpty(Propria.Filtro_Membro) Then Return Propria.Filtro_Membro
        Return If(Caminho_Coluna(Coluna), "")
    End Function

    ''' <summary>Shows only the rows whose cell of the column contains the text; the filters of several columns all apply.</summary>
    Public Sub Filtrar(Coluna As DataGridColumn, Texto As String)
        If String.IsNullOrWhiteSpace(Texto) Then _Filtros.Remove(Coluna) Else _Filtros(Coluna) = Texto
        Aplicar_Filtros()
    End Sub

    Public Sub Limpar_Filtros()
        _Filtros.Clear()
        Aplicar_Filtros()
    End Sub

    Private _Filtro_Da_Tela As Predicate(Of Object)
    Private _Filtro_Da_Grade As Predicate(Of Object)

    ''' <summary>The column filters join the filter the screen may have put on the rows; without column filters that one stays alone.</summary>
    Private Sub Aplicar_Filtros()
        If Not Items.CanFilter Then Exit Sub
        If Items.Filter IsNot _Filtro_Da_Grade Then _Filtro_Da_Tela = Items.Filter
        Dim Pares = (From Filtro In _Filtros Select New KeyValuePair(Of String, String)(Caminho_Filtro(Filtro.Key), Filtro.Value)).ToList()
        If Pares.Count = 0 Then
            _Filtro_Da_Grade = Nothing
            Items.Filter = _Filtro_Da_Tela
        Else
            Dim Da_Tela = _Filtro_Da_Tela
            _Filtro_Da_Grade = Function(Item) (Da_Tela Is Nothing OrElse Da_Tela(Item)) AndAlso JaltaRioDataGrid_Regras.Passa_Filtro(Item, Pares)
            Items.Filter = _Filtro_Da_Grade
        End If
        Atualizar_Rodape()
    End Sub

#End Region

#Region "Footer: totals and counter"

    Private ReadOnly Property Rodape_Visivel As Boolean
        Get
            Return (Mostrar_Total_Rodape OrElse Exibe_Somar OrElse LinhaTotais OrElse Mostrar_Somatorio_Colunas OrElse Mostrar_Contador OrElse
                    Columns.OfType(Of JaltaRioDataGridColumn).Any(Function(C) C.ExibirRodape)) AndAlso VisibilidadeColunas_Total = Visibility.Visible
        End Get
    End Property

    ''' <summary>The columns totalled in the footer: the numeric ones when the grid shows totals, and those asking for it.</summary>
    Private Function Colunas_Totalizadas() As List(Of JaltaRioDataGridColumn)
        Dim Todas = Mostrar_Total_Rodape OrElse Exibe_Somar OrElse LinhaTotais OrElse Mostrar_Somatorio_Colunas
        Return (From Coluna In Columns.OfType(Of JaltaRioDataGridColumn)()
                Where Coluna.Visibility = Visibility.Visible AndAlso (Coluna.ExibirRodape OrElse (Todas AndAlso TypeOf Coluna Is JaltaRioDataGridColuna_Numerica))).ToList()
    End Function

    Private Function Linhas_Visiveis() As IEnumerable
        Return Items.Cast(Of Object)().Where(Function(I) I IsNot CollectionView.NewItemPlaceholder)
    End Function

    Private Sub Atualizar_Rodape()
        If Not IsLoaded Then Exit Sub
        Dim Camada = AdornerLayer.GetAdornerLayer(Me)
        If Camada Is Nothing Then Exit Sub

        If Rodape_Visivel Then
            If _Rodape Is Nothing Then
                _Rodape = New Rodape_Adorno(Me)
                Camada.Add(_Rodape)
                Padding = New Thickness(Padding.Left, Padding.Top, Padding.Right, Padding.Bottom + Rodape_Adorno.Altura)
            End If
            _Rodape.InvalidateVisual()
        ElseIf _Rodape IsNot Nothing Then
            Camada.Remove(_Rodape)
            _Rodape.Desligar()
            _Rodape = Nothing
            Padding = New Thickness(Padding.Left, Padding.Top, Padding.Right, Math.Max(0, Padding.Bottom - Rodape_Adorno.Altura))
        End If
    End Sub

    Protected Overrides Sub OnRenderSizeChanged(sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
        If _Rodape IsNot Nothing Then _Rodape.InvalidateVisual()
    End Sub

    ''' <summary>Draws the footer along the bottom of the grid: the counter at the left, each total under its column.</summary>
    Private Class Rodape_Adorno
        Inherits Adorner

        Public Const Altura As Double = 22
        Private ReadOnly Grade As JaltaRioDataGrid

        Public Sub New(Grade As JaltaRioDataGrid)
            MyBase.New(Grade)
            Me.Grade = Grade
            IsHitTestVisible = False
            AddHandler Grade.LayoutUpdated, AddressOf Grade_Arrumada
        End Sub

        ''' <summary>Column widths and scrolling move the totals: the footer is drawn again after each layout of the grid.</summary>
        Private Sub Grade_Arrumada(sender As Object, e As EventArgs)
            InvalidateVisual()
        End Sub

        Public Sub Desligar()
            RemoveHandler Grade.LayoutUpdated, AddressOf Grade_Arrumada
        End Sub

        Protected Overrides Sub OnRender(Desenho As DrawingContext)
            Dim Topo = Grade.ActualHeight - Altura - Grade.BorderThickness.Bottom
            Desenho.DrawRectangle(SystemColors.ControlBrush, Nothing, New Rect(Grade.BorderThickness.Left, Topo, Math.Max(0, Grade.ActualWidth - Grade.BorderThickness.Left - Grade.BorderThickness.Right), Altura))
            Dim Linhas = Grade.Linhas_Visiveis()

            If Grade.Mostrar_Contador Then
                Escrever(Desenho, If(Grade.Texto_Contador, "") & Linhas.Cast(Of Object).Count(), 4, Topo, Grade.ActualWidth, TextAlignment.Left)
            End If

            Dim Deslocamento As Double = 0
            Dim Visor = Procurar_Descendente(Of ScrollViewer)(Grade)
            If Visor IsNot Nothing Then Deslocamento = Visor.HorizontalOffset
            Dim Totalizadas = Grade.Colunas_Totalizadas()

            Dim Inicio As Double = Grade.BorderThickness.Left + If(Grade.HeadersVisibility.HasFlag(DataGridHeadersVisibility.Row), Grade.RowHeaderActualWidth, 0) - Deslocamento
            For Each Coluna In Grade.Columns.Where(Function(C) C.Visibility = Visibility.Visible).OrderBy(Function(C) C.DisplayIndex)
                Dim Largura = Coluna.ActualWidth
                If Totalizadas.Contains(Coluna) Then
                    Dim Coluna_Total = DirectCast(Coluna, JaltaRioDataGridColumn)
                    Dim Texto = JaltaRioDataGrid_Regras.Texto_Celula(JaltaRioDataGrid_Regras.Somar(Linhas, Coluna_Total.Caminho_Valor), If(Coluna_Total.Formato(), "N2"))
                    If Not String.IsNullOrEmpty(Coluna_Total.TituloRodape) Then Texto = Coluna_Total.TituloRodape & " " & Texto
                    Escrever(Desenho, Texto, Inicio, Topo, Largura - 4, TextAlignment.Right)
                End If
                Inicio += Largura
            Next
        End Sub

        Private Sub Escrever(Desenho As DrawingContext, Texto As String, Esquerda As Double, Topo As Double, Largura As Double, Alinhamento As TextAlignment)
            If Largura <= 0 Then Exit Sub
            Dim Formatado As New FormattedText(Texto, CultureInfo.CurrentUICulture, FlowDirection.LeftToRight,
                                               New Typeface(Grade.FontFamily, FontStyles.Normal, FontWeights.SemiBold, FontStretches.Normal),
                                               Grade.FontSize, Grade.Foreground, VisualTreeHelper.GetDpi(Grade).PixelsPerDip) With {
                                               .MaxTextWidth = Largura, .MaxLineCount = 1, .TextAlignment = Alinhamento, .Trimming = TextTrimming.CharacterEllipsis}
            Desenho.DrawText(Formatado, New Point(Esquerda, Topo + (Altura - Formatado.Height) / 2))
        End Sub

    End Class

#End Region

#Region "Export and print"

    ''' <summary>Adds to the workbook a sheet with the grid's shown columns and one row per item of the list (the grid's rows when none is given).</summary>
    Public Sub Prepara_Dados_Exportacao(Documento As SpreadsheetDocument, Optional Lista As IEnumerable = Nothing, Optional Nome_Planilha As String = "Planilha")
        Dim Colunas = Colunas_Dados()
        JaltaRioDataGrid_Regras.Escrever_Planilha(Documento, Nome_Planilha,
                                                  Colunas.Select(Function(C) Cabecalho_Texto(C)).ToList(),
                                                  JaltaRioDataGrid_Regras.Linhas_Exportacao(If(Lista, Linhas_Visiveis()), Colunas.Select(Function(C) Caminho_Coluna(C)).ToList()),
                                                  Colunas.Select(Function(C) Formato_Coluna(C)).ToList())
    End Sub

    ''' <summary>Writes the rows the grid shows (filtered and sorted) to a spreadsheet file.</summary>
    Public Sub Exportar(Exportar As Formato_Exportacao, Nome_do_Arquivo As String)
        Using Documento = JaltaRio_Funcoes.OpenXml_Document_Helper.Criar_SpreadSheet(Nome_do_Arquivo)
            Prepara_Dados_Exportacao(Documento, Linhas_Visiveis(), If(Caption, IO.Path.GetFileNameWithoutExtension(Nome_do_Arquivo)))
            Documento.WorkbookPart.Workbook.Save()
        End Using
    End Sub

    ''' <summary>
    ''' Prints the rows the grid shows under a title and subtitle, in the page orientation asked ("Landscape" lays the
    ''' page down); Filtros is a line under the title, and the extra header and footer may be blocks of text.
    ''' </summary>
    Public Sub Imprimir(Titulo As String, Optional Subtitulo As String = "", Optional Orientacao As Object = Nothing,
                        Optional Filtros As String = "", Optional Cabecalho_Extra As Object = Nothing, Optional Rodape_Extra As Object = Nothing)
        Dim Impressao As New PrintDialog
        If Not Impressao.ShowDialog().GetValueOrDefault() Then Exit Sub

        Dim Largura = Impressao.PrintableAreaWidth
        Dim Altura = Impressao.PrintableAreaHeight
        If Orientacao IsNot Nothing AndAlso String.Equals(Orientacao.ToString(), "Landscape", StringComparison.OrdinalIgnoreCase) AndAlso Largura < Altura Then
            Largura = Impressao.PrintableAreaHeight
            Altura = Impressao.PrintableAreaWidth
        End If

        Dim Documento As New FlowDocument With {.PageWidth = Largura, .PageHeight = Altura, .ColumnWidth = Largura, .PagePadding = New Thickness(40),
                                                .FontFamily = FontFamily, .FontSize = 10}
        Documento.Blocks.Add(New Paragraph(New Run(Titulo)) With {.FontSize = 16, .FontWeight = FontWeights.Bold})
        If Not String.IsNullOrEmpty(Subtitulo) Then Documento.Blocks.Add(New Paragraph(New Run(Subtitulo)) With {.FontSize = 12})
        If Not String.IsNullOrEmpty(Filtros) Then Documento.Blocks.Add(New Paragraph(New Run(Filtros)))
        Adicionar_Bloco(Documento, Cabecalho_Extra)

        Dim Colunas = Colunas_Dados()
        Dim Tabela As New Table With {.CellSpacing = 0}
        For Each Coluna In Colunas
            Dim Caracteres = JaltaRioDataGridInformacoes_Exportacao_Impressao.GetWidth(Coluna)
            Tabela.Columns.Add(New TableColumn With {.Width = If(Double.IsNaN(Caracteres), New GridLength(Math.Max(1, Coluna.ActualWidth), GridUnitType.Star), New GridLength(Caracteres, GridUnitType.Star))})
        Next
        Dim Grupo As New TableRowGroup
        Grupo.Rows.Add(Linha_Impressao(Colunas.Select(Function(C) Cabecalho_Texto(C)), Colunas, True))
        Dim Caminhos = Colunas.Select(Function(C) Caminho_Coluna(C)).ToList()
        For Each Valores In JaltaRioDataGrid_Regras.Linhas_Exportacao(Linhas_Visiveis(), Caminhos)
            Grupo.Rows.Add(Linha_Impressao(Valores.Select(Function(V, I) JaltaRioDataGrid_Regras.Texto_Celula(V, Formato_Coluna(Colunas(I)))), Colunas, False))
        Next
        If Rodape_Visivel Then
            Dim Totalizadas = Colunas_Totalizadas()
            Grupo.Rows.Add(Linha_Impressao(Colunas.Select(Function(C) If(Totalizadas.Contains(C), JaltaRioDataGrid_Regras.Texto_Celula(
                                               JaltaRioDataGrid_Regras.Somar(Linhas_Visiveis(), Caminho_Coluna(C)), If(Formato_Coluna(C), "N2")), "")), Colunas, True))
        End If
        Tabela.RowGroups.Add(Grupo)
        Documento.Blocks.Add(Tabela)
        Adicionar_Bloco(Documento, Rodape_Extra)

        Impressao.PrintDocument(DirectCast(Documento, IDocumentPaginatorSource).DocumentPaginator, Titulo)
    End Sub

    Private Shared Sub Adicionar_Bloco(Documento As FlowDocument, Extra As Object)
        If TypeOf Extra Is Block Then
            Documento.Blocks.Add(DirectCast(Extra, Block))
        ElseIf Extra IsNot Nothing AndAlso Not String.IsNullOrEmpty(Extra.ToString()) Then
            Documento.Blocks.Add(New Paragraph(New Run(Extra.ToString())))
        End If
    End Sub

    Private Shared Function Linha_Impressao(Textos As IEnumerable(Of String), Colunas As List(Of DataGridColumn), Destaque As Boolean) As TableRow
        Dim Linha As New TableRow
        Dim Indice As Integer = 0
        For Each Texto In Textos
            Dim Paragrafo As New Paragraph(New Run(Texto)) With {.Margin = New Thickness(2, 1, 2, 1)}
            If TypeOf Colunas(Indice) Is JaltaRioDataGridColuna_Numerica Then Paragrafo.TextAlignment = TextAlignment.Right
            Dim Celula As New TableCell(Paragrafo) With {.BorderBrush = Brushes.Gray, .BorderThickness = New Thickness(0, 0, 0, 0.5)}
            If Destaque Then Celula.FontWeight = FontWeights.Bold
            Linha.Cells.Add(Celula)
            Indice += 1
        Next
        Return Linha
    End Function

#End Region

    Private Shared Function Procurar_Ascendente(Of T As DependencyObject)(Elemento As DependencyObject) As T
        While Elemento IsNot Nothing AndAlso Not TypeOf Elemento Is T
            Elemento = If(TypeOf Elemento Is Visual OrElse TypeOf Elemento Is Media3D.Visual3D, VisualTreeHelper.GetParent(Elemento), LogicalTreeHelper.GetParent(Elemento))
        End While
        Return DirectCast(Elemento, T)
    End Function

    Private Shared Function Procurar_Descendente(Of T As DependencyObject)(Elemento As DependencyObject) As T
        For Indice = 0 To VisualTreeHelper.GetChildrenCount(Elemento) - 1
            Dim Filho = VisualTreeHelper.GetChild(Elemento, Indice)
            If TypeOf Filho Is T Then Return DirectCast(Filho, T)
            Dim Achado = Procurar_Descendente(Of T)(Filho)
            If Achado IsNot Nothing Then Return Achado
        Next
        Return Nothing
    End Function

End Class
